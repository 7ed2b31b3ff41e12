' Edits the properties of one tubing system in a modal form. The constructor copies the system's
' values into text boxes, a block-count spin box and, in 平面図 drawing mode, a checklist of the
' document's floors. KeyPress filters, Validating handlers and ErrorCheck constrain the input, and
' the OK button closes with DialogResult.OK only after ErrorCheck passes. Writing the edits back
' is a separate public step, ReflectionInputData, which fills the given system from the controls
' and, in 平面図 mode, rebuilds its floor list and sets FloorSettingChanged. The 国内 mode adds
' bottom-floor room fields and their checks, while 海外版 hides that group and shrinks the form.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.Utilitys
Imports Lorvolin.FixedDataObjects

Namespace DialogObjects
Public Class systemPropertyDialog

    ''' <summary>
    ''' Order matters here: _root must be set before InitializeForm and
    ''' InitializeLocalizationSettings read it. _system must be set before ErrorCheck or the floor
    ''' ItemCheck handler can run.
    ''' </summary>
    Public Sub New(ByVal root As Root, ByVal system As TubingSystem)
        ' The wait cursor stays on while the form is built and is reset to the default at the end
        ' of this_Load.
        root.MainWindow.Cursor = Cursors.WaitCursor
        _root = root
        _document = root.ActiveDocument

        ' These run alongside the Handles-based systemPropertyDialog_Load and
        ' systemPropertyDialog_FormClosed below, so each Load and FormClosed event reaches two
        ' handlers.
        AddHandler Me.Load, AddressOf Me.this_Load
        AddHandler Me.FormClosed, AddressOf Me.this_FormClosed

        ' InitializeForm records Me.Size as the design size, so it must run after
        ' InitializeComponent has applied the designer layout; this_Load later uses that size as
        ' MinimumSize.
        Me.InitializeComponent()
        Me.InitializeForm()

        ' The designer heights of the target-floor group box and its list view are captured before
        ' the localization, window text, 海外版 relayout and list-filling steps. They are put back
        ' once the list is filled, whatever those steps did to them.
        Dim savedGroupBoxHeight As Integer = targetFloorGroupBox.Height
        Dim savedListViewHeight As Integer = floorListView.Height

        InitializeLocalizationSettings()

        '表示テキストの書き換え
        '暖房・冷房温度条件_夏季 乾球温度TextBox
        AddHandler dbSummerTextBox.KeyPress, AddressOf textBox_KeyPress
        '暖房・冷房温度条件_夏季 湿球温度TextBox
        AddHandler wbSummerTextBox.KeyPress, AddressOf textBox_KeyPress
        '暖房・冷房温度条件_夏季 相対湿度TextBox
        AddHandler rhSummerTextBox.KeyPress, AddressOf textBox_KeyPress
        '暖房・冷房温度条件_冬季 乾球温度TextBox
        AddHandler dbWinterTextBox.KeyPress, AddressOf textBox_KeyPress
        '暖房・冷房温度条件_冬季 湿球温度TextBox
        AddHandler wbWinterTextBox.KeyPress, AddressOf textBox_KeyPress
        '暖房・冷房温度条件_冬季 相対湿度TextBox
        AddHandler rhWinterTextBox.KeyPress, AddressOf textBox_KeyPress
        '入口水温_夏期TextBox
        AddHandler waterTempSummerTextBox.KeyPress, AddressOf textBox_KeyPress
        '入口水温_冬期TextBox
        AddHandler waterTempWinterTextBox.KeyPress, AddressOf textBox_KeyPress
        '相当長計算のための係数TextBox
        AddHandler coefForEquivLengthTextBox.KeyPress, AddressOf textBox_KeyPress
        '室内機外機標高差TextBox
        AddHandler elevationTextBox.KeyPress, AddressOf textBox_KeyPress
        '不凍液濃度TextBox
        AddHandler antiFreezeSolutionTextBox.KeyPress, AddressOf textBox_KeyPress
        '水量TextBox
        AddHandler waterAndFlowTextBox.KeyPress, AddressOf textBox_KeyPress
        '最小室寸法　縦TextBox
        AddHandler roomDimensionLengthTextBox.KeyPress, AddressOf textBox_KeyPress
        '最小室寸法　横TextBox
        AddHandler roomDimensionWidthTextBox.KeyPress, AddressOf textBox_KeyPress
        '最小室寸法　高さTextBox
        AddHandler roomDimensionHeightTextBox.KeyPress, AddressOf textBox_KeyPress
        '入力チェック
        '暖房・冷房温度条件_夏季 乾球温度TextBox
        AddHandler dbSummerTextBox.Validating, AddressOf OnTemperatureValidating
        '暖房・冷房温度条件_夏季 湿球温度TextBox
        AddHandler wbSummerTextBox.Validating, AddressOf OnTemperatureValidating
        '暖房・冷房温度条件_夏季 相対湿度TextBox
        AddHandler rhSummerTextBox.Validating, AddressOf OnTemperatureValidating
        '暖房・冷房温度条件_冬季 乾球温度TextBox
        AddHandler dbWinterTextBox.Validating, AddressOf OnTemperatureValidating
        '暖房・冷房温度条件_冬季 湿球温度TextBox
        AddHandler wbWinterTextBox.Validating, AddressOf OnTemperatureValidating
        '暖房・冷房温度条件_冬季 相対湿度TextBox
        AddHandler rhWinterTextBox.Validating, AddressOf OnTemperatureValidating

        'KeyPressイベント追加
        'System Name
        AddHandler systemNameTextBox.KeyPress, AddressOf Me.systemNameTect_KeyPress


        '===海外版対応で追加===
        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            ' In 海外版 mode this group box takes the place of minRoomDimensionsGroupBox (see the
            ' relayout below), so it is given that box's Tag value as well.
            Me.exceptBottomFloorGroupBox.Tag = Me.minRoomDimensionsGroupBox.Tag
        End If
        '===海外版対応で追加===

        '小ビル位置
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            '最小室寸法　縦TextBox
            AddHandler bottomRoomDimensionLengthTextBox.KeyPress, AddressOf textBox_KeyPress
            '最小室寸法　横TextBox
            AddHandler bottomRoomDimensionWidthTextBox.KeyPress, AddressOf textBox_KeyPress
            '最小室寸法　高さTextBox
            AddHandler bottomRoomDimensionHeightTextBox.KeyPress, AddressOf textBox_KeyPress
        End If

        '文字列設定
        root.TextManager.InitializeWindow(Me)

        '表示設定
        systemNameTextBox.Text = system.Text
        ' The range is set before Value because a NumericUpDown rejects a Value outside
        ' Minimum..Maximum. A stored count such as 4 or 100 would throw
        ' ArgumentOutOfRangeException here.
        blockSizeNumericUpDown.Minimum = 5
        blockSizeNumericUpDown.Maximum = 99
        ' The block count is loaded only in 系統図 mode, and the canvas group is enabled only then.
        ' ReflectionInputData writes the count back under the same condition.
        If system.DrawingMode = DrawingModeKeys.系統図 Then blockSizeNumericUpDown.Value = system.CanvasBlockCount
        canvasSizeGroupBox.Enabled = system.DrawingMode = DrawingModeKeys.系統図
        ' Temperatures, the coefficient, the elevation, the concentration and room sizes are shown
        ' with one decimal, while RH, water temperatures and flow are shown as whole numbers. The
        ' RH KeyPress filter accepts digits only, which matches the whole-number display.
        dbSummerTextBox.Text = system.Temperature.DB.Summer.ToString("0.0")
        dbWinterTextBox.Text = system.Temperature.DB.Winter.ToString("0.0")
        wbSummerTextBox.Text = system.Temperature.WB.Summer.ToString("0.0")
        wbWinterTextBox.Text = system.Temperature.WB.Winter.ToString("0.0")
        rhSummerTextBox.Text = system.Temperature.RH.Summer.ToString("0")
        rhWinterTextBox.Text = system.Temperature.RH.Winter.ToString("0")
        waterTempSummerTextBox.Text = system.WaterTemp.Summer.ToString("0")
        waterTempWinterTextBox.Text = system.WaterTemp.Winter.ToString("0")
        coefForEquivLengthTextBox.Text = system.MeasureCoefficient.ToString("0.0")
        elevationTextBox.Text = system.Elevation.ToString("0.0")
        antiFreezeSolutionTextBox.Text = system.AntiFreezeSolution.ToString("0.0")
        roomDimensionLengthTextBox.Text = system.MinRoomDimensionLength.ToString("0.0")
        roomDimensionWidthTextBox.Text = system.MinRoomDimensionWidth.ToString("0.0")
        roomDimensionHeightTextBox.Text = system.MinRoomDimensionHeight.ToString("0.0")
        waterAndFlowTextBox.Text = system.WaterFlow.ToString("0")

        'ヘルプトピックの設定
        root.SetHelpTopic(Me, HelpPageKeys.系統図の設定_系統のプロパティ)

        ' Cancel is the default result, so closing through the window's close box reports Cancel.
        ' Only okButton_Click switches it to OK, after ErrorCheck succeeds.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        ' Only 国内 mode loads the bottom-floor room sizes. 海外版 instead moves the other room-size
        ' group into the place of the combined group and shortens the form.
        Select Case _root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                bottomRoomDimensionWidthTextBox.Text = system.MinBottomFloorRoomDimensionWidth.ToString("0.0")
                bottomRoomDimensionLengthTextBox.Text = system.MinBottomFloorRoomDimensionLength.ToString("0.0")
                bottomRoomDimensionHeightTextBox.Text = system.MinBottomFloorRoomDimensionHeight.ToString("0.0")

            Case Root.ApplicationModeKeys.海外版
                exceptBottomFloorGroupBox.Parent = Me
                exceptBottomFloorGroupBox.Location = New Point(minRoomDimensionsGroupBox.Location.X, minRoomDimensionsGroupBox.Location.Y)
                exceptBottomFloorGroupBox.Width = minRoomDimensionsGroupBox.Width
                minRoomDimensionsGroupBox.Visible = False
                ' The form shrinks by the bottom-floor group's height plus the moved group's top
                ' plus 12. For example, a height of 600 with a 120-high group at top 40 gives 600
                ' - 120 - 40 - 12 = 428.
                Me.Height = Me.Height - bottomFloorGroupBox.Height - exceptBottomFloorGroupBox.Top - 12
        End Select

        ' For a read-only system, every TextBox and NumericUpDown is disabled, including those
        ' nested in tab pages and group boxes. Buttons and the floor list view are left as they
        ' are.
        refrectionTubingSystemProtect(system.IsReadOnly, Me.Controls)

        '変更:2009/09/03
        _system = system
        ' Label9 gets entry 6 of the Label offset in the system-management text resources. In 海外版
        ' mode it is then placed 5 pixels to the right of Label2.
        Me.Label9.Text = root.TextManager.GetText(TextResourceKeys.画面_系統管理, TestResourceOffsetKeys.Label, 6)
        '変更 Start 2010/05/13
        If root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            '負の値：室外機より室内機が高い　表示位置調整
            Me.Label9.Left = Me.Label2.Left + Me.Label2.Width + 5
        End If
        '変更 End 2010/05/13

        'フロア選択リストの設定
        If system.DrawingMode = DrawingModeKeys.平面図 Then
            ' One item is added per document floor. Tag keeps the Floor object, which
            ' ReflectionInputData and floorListView_ItemCheck read back, and the second column
            ' shows the floor height with two decimals. An item is checked when the system's
            ' FloorList already has the floor's key; turning an item on does not trip the
            ' ItemCheck veto, which reacts only to unchecking.
            floorListView.BeginUpdate()
            floorListView.Items.Clear()
            For Each floorEntry As Floor In _root.ActiveDocument.Floors
                Dim item As ListViewItem = floorListView.Items.Add(floorEntry.FloorName)
                item.Tag = floorEntry
                item.SubItems.Add(floorEntry.FloorHeight.ToString("0.00"))
                item.Checked = system.FloorList.ContainsKey(floorEntry.Key)
            Next
            '１項目かつ非チェックのものがあればチェックをつける(本来ありえないが対処)
            If floorListView.Items.Count = 1 AndAlso Not floorListView.Items(0).Checked Then
                ' With a single floor, that floor is forced on, so ErrorCheck's rule of at least
                ' one checked floor holds from the start.
                floorListView.Items(0).Checked = True
            End If
            floorListView.EndUpdate()

            targetFloorGroupBox.Height = savedGroupBoxHeight
            floorListView.Height = savedListViewHeight
        Else
            ' In drawing modes other than 平面図, the floor tab is taken out of the tab control
            ' entirely.
            mainTabControl.TabPages.Remove(floorSettingsTabPage)
            floorSettingsTabPage.Visible = False
        End If
        ' ShowFloorSettingTab works as a one-shot request: it is cleared as soon as it is read,
        ' and the floor tab is opened first.
        If system.ShowFloorSettingTab Then
            system.ShowFloorSettingTab = False
            mainTabControl.SelectedTab = floorSettingsTabPage
        End If
    End Sub    '準備

    ''' <summary>
    ''' The tab, group and column captions are picked by mode: the Japanese text in 国内 mode and the
    ''' English text in every other mode.
    ''' </summary>
    Private Sub InitializeLocalizationSettings()
        basicSettingsTabPage.Text = If(_root.ApplicationMode = Root.ApplicationModeKeys.国内, "基本設定", "Basic Settings")
        floorSettingsTabPage.Text = If(_root.ApplicationMode = Root.ApplicationModeKeys.国内, "フロアの設定", "Floor Settings")
        targetFloorGroupBox.Text = If(_root.ApplicationMode = Root.ApplicationModeKeys.国内, "対象のフロア", "Target Floor")
        floorListView.Columns(0).Text = If(_root.ApplicationMode = Root.ApplicationModeKeys.国内, "フロア名", "Floor Name")
        floorListView.Columns(1).Text = If(_root.ApplicationMode = Root.ApplicationModeKeys.国内, "階高 [m]", "Floor Height [m]")
    End Sub

    ''' <summary>
    ''' CDbl throws on text it cannot parse. In 海外版 mode ErrorCheck skips elevation, anti-freeze,
    ''' flow and room sizes, so those are read as typed through ConvertValue.ToDouble.
    ''' </summary>
    Public Sub ReflectionInputData(ByVal system As TubingSystem)
        '入力データ反映
        system.Text = systemNameTextBox.Text
        ' The block count is written only in 系統図 mode, matching the only mode where the
        ' constructor loads it and enables the spin box.
        If system.DrawingMode = DrawingModeKeys.系統図 Then system.CanvasBlockCount = CInt(blockSizeNumericUpDown.Value)
        system.Temperature.DB.Summer = CDbl(dbSummerTextBox.Text)
        system.Temperature.DB.Winter = CDbl(dbWinterTextBox.Text)
        system.Temperature.WB.Summer = CDbl(wbSummerTextBox.Text)
        system.Temperature.WB.Winter = CDbl(wbWinterTextBox.Text)
        system.Temperature.RH.Summer = CDbl(rhSummerTextBox.Text)
        system.Temperature.RH.Winter = CDbl(rhWinterTextBox.Text)
        system.WaterTemp.Summer = ConvertValue.ToDouble(waterTempSummerTextBox.Text)
        system.WaterTemp.Winter = ConvertValue.ToDouble(waterTempWinterTextBox.Text)
        system.MeasureCoefficient = ConvertValue.ToDouble(coefForEquivLengthTextBox.Text)
        system.Elevation = ConvertValue.ToDouble(elevationTextBox.Text)
        system.AntiFreezeSolution = ConvertValue.ToDouble(antiFreezeSolutionTextBox.Text)
        system.MinRoomDimensionLength = ConvertValue.ToDouble(roomDimensionLengthTextBox.Text)
        system.MinRoomDimensionWidth = ConvertValue.ToDouble(roomDimensionWidthTextBox.Text)
        system.MinRoomDimensionHeight = ConvertValue.ToDouble(roomDimensionHeightTextBox.Text)
        ' Bottom-floor room sizes are written only in 国内 mode, the one mode where those boxes are
        ' loaded and checked.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            system.MinBottomFloorRoomDimensionLength = CDbl(bottomRoomDimensionLengthTextBox.Text)
            system.MinBottomFloorRoomDimensionWidth = CDbl(bottomRoomDimensionWidthTextBox.Text)
            system.MinBottomFloorRoomDimensionHeight = CDbl(bottomRoomDimensionHeightTextBox.Text)
        End If
        system.WaterFlow = ConvertValue.ToDouble(waterAndFlowTextBox.Text)

        If system.DrawingMode = DrawingModeKeys.平面図 Then
            ' This snapshot of the current floors lets floors that stay checked keep their
            ' existing Floor objects, with their pages and shapes, after FloorList is cleared
            ' below.
            Dim currentFloorList As New Dictionary(Of Integer, Floor)
            For Each pair As KeyValuePair(Of Integer, Floor) In system.FloorList
                currentFloorList.Add(pair.Key, pair.Value)
            Next
            ' floorItem starts as every checked item. The key loop removes each item whose floor
            ' the system already has, so what remains are newly checked floors, and floorRemoved
            ' marks a system floor that is no longer checked. Example: the system has keys {1,2}
            ' and the user checks {2,3}. Key 1 is not found, so floorRemoved is set; key 2 matches
            ' and is removed; {3} remains, so the setting counts as changed.
            Dim floorItem As New List(Of ListViewItem)
            For Each checkedItem As ListViewItem In Me.floorListView.Items
                If checkedItem.Checked Then
                    floorItem.Add(checkedItem)
                End If
            Next
            Dim floorRemoved As Boolean = False
            For Each floorKey As Integer In system.FloorList.Keys
                Dim existKey As Boolean = False  'キーの有無フラグ
                For Each checkedItem As ListViewItem In floorItem
                    Dim targetFloor As Floor = CType(checkedItem.Tag(), Floor)
                    If floorKey = targetFloor.Key Then
                        ' Removing from floorItem inside its own For Each is immediately followed
                        ' by Exit For, so the List enumerator never advances after the change.
                        ' Advancing after a change would throw InvalidOperationException.
                        floorItem.Remove(checkedItem)
                        existKey = True
                        Exit For
                    End If
                Next
                If Not existKey Then
                    'キー削除
                    floorRemoved = True
                End If
            Next
            If floorItem.Count > 0 OrElse floorRemoved Then
                _floorSettingChanged = True
            End If
            ' This reads the backing field, which is never reset to False in this class. Once one
            ' call has found a change, later calls on the same dialog also rebuild.
            If FloorSettingChanged Then
                ' The list is rebuilt in list-view order. A floor already in the snapshot is
                ' reused as it is. A new floor copies the document floor through Import, gets a
                ' fresh page from AddSdoPage, and then copies the layers and the three shape-key
                ' sets from the document floor's page.
                system.FloorList.Clear()
                For Each checkedItem As ListViewItem In Me.floorListView.Items
                    If checkedItem.Checked Then
                        Dim targetFloor As Floor = CType(checkedItem.Tag(), Floor)
                        If currentFloorList.ContainsKey(targetFloor.Key) Then
                            system.FloorList.Add(targetFloor.Key, currentFloorList(targetFloor.Key))
                        Else
                            Dim newFloor As New Floor(_root, targetFloor.Key)
                            newFloor.Import(targetFloor)
                            newFloor.Page = _root.MainWindow.SdoWrapper.AddSdoPage(system, Nothing, False, targetFloor)
                            newFloor.Page.Layers.Import(targetFloor.Page.Layers)
                            newFloor.Page.Shapes.StartingPointShapeKeys.Import(targetFloor.Page.Shapes.StartingPointShapeKeys)
                            newFloor.Page.Shapes.FunctionPointShapeKeys.Import(targetFloor.Page.Shapes.FunctionPointShapeKeys)
                            newFloor.Page.Shapes.LineTipConnectionInfoShapeKeys.Import(targetFloor.Page.Shapes.LineTipConnectionInfoShapeKeys)
                            system.FloorList.Add(targetFloor.Key, newFloor)
                        End If
                    End If
                Next
                ' These follow-up calls run only when the floor set changed: refresh the floor tab
                ' pages, refresh the background images, reconnect equipment to floors, then
                ' AfterEditProcedure with True.
                system.RefreshFloorTabPages()
                system.RefreshBackGroundImage()
                system.ConnectEquipmentsToFloors()
                _root.MainWindow.SdoWrapper.AfterEditProcedure(True, Nothing, Nothing)
            End If
        End If
    End Sub

#Region " コントロールイベント "

    ''' <summary>
    ''' Cancel closes without running any checks; nothing is written to the system by this dialog
    ''' unless ReflectionInputData is called.
    ''' </summary>
    Private Sub cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cancel_Button.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

#End Region

    ''' <summary>
    ''' When ErrorCheck fails, the dialog stays open. The failing check has already focused the
    ''' offending box or opened the floor tab and shown its message.
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okButton.Click

        If Me.ErrorCheck = True Then '例外処理としてエラーチェックを行い
            '成功ならOKを返すようにした

            'OKで抜ける
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' This saves the bounds on every close. this_FormClosed, which also runs, saves them again
    ''' only for sizable border styles.
    ''' </summary>
    Private Sub systemPropertyDialog_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        '位置とサイズをコンフィグへ通知する
        _root.AppConfig.SetFormBounds(Me)
    End Sub

    ''' <summary>
    ''' Set to True by ReflectionInputData when the checked floors differ from the system's floor
    ''' keys, either by an added or a removed floor.
    ''' </summary>
    Private _floorSettingChanged As Boolean = False

    Public ReadOnly Property FloorSettingChanged() As Boolean
        Get
            Return _floorSettingChanged
        End Get
    End Property

    ''' <summary>
    ''' エラーチェック
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ErrorCheck() As Boolean
        ' Checks run in a fixed order, and the first failure focuses its control, shows a message
        ' and returns False. The order is: summer water temperature, winter water temperature,
        ' coefficient, then the 国内-only NumberCheck fields, then the floor selection. Temperature
        ' and RH boxes are not checked here because OnTemperatureValidating covers them.
        Dim temp As Double
        '入口水温_夏期 ■■■
        temp = ConvertValue.ToDouble(Me.waterTempSummerTextBox.Text)
        ' Bounds come from FixedDatas.LimitValues and are inclusive: a value equal to either limit
        ' passes, and only one strictly below the lower or above the upper is rejected.
        If temp < ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.入口水温_夏季の下限)) Or temp > ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.入口水温_夏季の上限)) Then
            Me.waterTempSummerTextBox.Focus()
            MessageBox.Show((_root.TextManager.GetText(11903)), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            '変更 End 2008/05/11
            Return False
        End If
        '入口水温_冬期 ■■■
        temp = Utilitys.ConvertValue.ToDouble(Me.waterTempWinterTextBox.Text)
        If temp < Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.入口水温_冬季の下限)) Or temp > Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.入口水温_冬季の上限)) Then
            Me.waterTempWinterTextBox.Focus()
            MessageBox.Show((_root.TextManager.GetText(11904)), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            '変更 End 2008/05/11
            Return False
        End If
        '相当長さ計算のための係数 ■■■
        temp = Utilitys.ConvertValue.ToDouble(Me.coefForEquivLengthTextBox.Text)
        If temp < Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.相当長計算のための係数の下限)) Or temp > Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.相当長計算のための係数の上限)) Then
            Me.coefForEquivLengthTextBox.Focus()
            MessageBox.Show((_root.TextManager.GetText(11907)), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            '変更 End 2008/05/11
            Return False
        End If

        '室内機外機標高差
        '水量
        '地下の最下層階以外の居室

        '小ビル位置
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' NumberCheck allows 1 decimal for the elevation, the concentration and all six room
            ' sizes, and 0 decimals for the water flow. None of these checks run in 海外版 mode.
            If NumberCheck(Me.elevationTextBox, 1, Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.室内外機高低差の下限値)),
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.室内外機高低差の上限値)), "室内外機高低差") = False Then Return False
            If NumberCheck(Me.antiFreezeSolutionTextBox, 1,
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.不凍液濃度の下限値)),
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.不凍液濃度の上限値)), "不凍液濃度") = False Then Return False
            If NumberCheck(Me.waterAndFlowTextBox, 0,
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.水量の下限値)),
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.水量の上限値)), "水量") = False Then Return False
            If NumberCheck(Me.roomDimensionLengthTextBox, 1,
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階以外の居室_縦の下限値)),
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階以外の居室_縦の上限値)), "最小室寸法 - 地下の最下層階以外の居室の縦") = False Then Return False
            If NumberCheck(Me.roomDimensionWidthTextBox, 1,
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階以外の居室_横の下限値)),
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階以外の居室_横の上限値)), "最小室寸法 - 地下の最下層階以外の居室の横") = False Then Return False
            If NumberCheck(Me.roomDimensionHeightTextBox, 1,
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階以外の居室_高さの下限値)),
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階以外の居室_高さの上限値)), "最小室寸法 - 地下の最下層階以外の居室の高さ") = False Then Return False

            '地下の最下層階の居室が入力可能範囲内で入力がされていなければ
            If NumberCheck(Me.bottomRoomDimensionLengthTextBox, 1,
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階の居室_縦の下限値)),
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階の居室_縦の上限値)), "最小室寸法 - 地下の最下層階の居室の縦") = False Then Return False
            If NumberCheck(Me.bottomRoomDimensionWidthTextBox, 1,
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階の居室_横の下限値)),
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階の居室_横の上限値)), "最小室寸法 - 地下の最下層階の居室の横") = False Then Return False
            If NumberCheck(Me.bottomRoomDimensionHeightTextBox, 1,
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階の居室_高さの下限値)),
                           Utilitys.ConvertValue.ToDouble(FixedDatas.LimitValues(LimitValueKeys.最小室寸法_地下の最下層階の居室_高さの上限値)), "最小室寸法 - 地下の最下層階の居室の高さ") = False Then Return False
        End If

        ' In 平面図 mode at least one floor must be checked; otherwise the floor tab is brought
        ' forward so the user sees the empty list along with the message.
        If (_system.DrawingMode = DrawingModeKeys.平面図) Then
            '一つもチェックがない場合
            Dim check = False
            For Each item As ListViewItem In Me.floorListView.Items
                If item.Checked = True Then
                    check = True
                    Exit For
                End If
            Next
            If check = False Then
                mainTabControl.SelectedTab = floorSettingsTabPage
                MessageBox.Show(_root.TextManager.GetText(11908), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If

        Return True
    End Function    'エラーチェック

    ''' <summary>
    ''' Acts only in 国内 mode and returns True in every other mode. The cases are taken in order:
    ''' empty text, non-numeric text, out of range (inclusive bounds), then too many decimals. Empty
    ''' text is replaced with the text of the converted number and accepted. Passing text is
    ''' rewritten as num.ToString, so "12.50" becomes "12.5".
    ''' </summary>
    Private Function NumberCheck(ByVal target As TextBox, ByVal digits As Integer, ByVal lowerLimit As Double, ByVal upperLimit As Double, ByVal objName As String) As Boolean
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            Dim num As Double = ConvertValue.ToDouble(target.Text)
            If target.Text.Length = 0 Then
                '未入力なら変換値を設定する
                target.Text = num.ToString
                Return True
            ElseIf Not IsNumeric(target.Text) Then
                '入力文字の確認
                target.Focus()
                MessageBox.Show(String.Format("{0}の入力値が正しくありません。", objName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            ElseIf num < lowerLimit Or upperLimit < num Then
                '範囲チェック
                target.Focus()
                MessageBox.Show(String.Format("{0}が範囲外です。", objName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            ElseIf SmallNumberDigits(num) > digits Then
                '小数点以下の桁数
                target.Focus()
                MessageBox.Show(String.Format("{0}の小数点以下の桁数が正しくありません。", objName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Else
                target.Text = num.ToString
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' 小数点以下の桁数を返す関数
    ''' </summary>
    ''' <param name="val"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SmallNumberDigits(ByVal val As Double) As Integer
        ' The decimals are counted in the default ToString output of the value. For 3.25 the
        ' string is "3.25": the length is 4 and the '.' is at index 1, so i becomes 2 and 4 - 2 =
        ' 2 digits follow. A value with no '.' in its string, such as 5, gives 0.
        Dim length As Integer = val.ToString.Length             '全体の長さ
        Dim i As Integer = val.ToString.IndexOf(".")            '小数点はどこに位置しているのか
        If i = -1 Then                                          '小数点を持っていない場合0を返す
            Return 0
        Else
            i += 1
            If length = i Then                                  '小数点はあるが末尾にある場合、0を返す
                Return 0
            Else
                Return val.ToString.Substring(i, length - i).Length
            End If
        End If
    End Function

    ''' <summary>
    ''' The limits come from _document.ActiveSystem, not from the _system being edited, and the pair
    ''' is chosen by which of the six boxes raised the event. Out-of-range input selects all the
    ''' text, shows the two messages, and cancels validation so focus stays in the box. In-range
    ''' input recalculates the matching season's DB/WB/RH set and writes all three back.
    ''' </summary>
    Private Sub OnTemperatureValidating(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs)
        Dim maxTemp As Temperature = _document.ActiveSystem.GetMaxTemperature()
        Dim minTemp As Temperature = _document.ActiveSystem.GetMinTemperature()
        ' min and max keep 0 only if the sender is none of the six boxes. This handler is attached
        ' to exactly those six in the constructor, so one branch always applies.
        Dim min As Double, max As Double
        Dim value As Double = ConvertValue.ToDouble(DirectCast(sender, TextBox).Text)
        Dim txt As TextBox = DirectCast(sender, TextBox)
        If sender Is dbSummerTextBox Then
            min = minTemp.DB.Summer
            max = maxTemp.DB.Summer
        ElseIf sender Is dbWinterTextBox Then
            min = minTemp.DB.Winter
            max = maxTemp.DB.Winter
        ElseIf sender Is wbSummerTextBox Then
            min = minTemp.WB.Summer
            max = maxTemp.WB.Summer
        ElseIf sender Is wbWinterTextBox Then
            min = minTemp.WB.Winter
            max = maxTemp.WB.Winter
        ElseIf sender Is rhSummerTextBox Then
            min = minTemp.RH.Summer
            max = maxTemp.RH.Summer
        ElseIf sender Is rhWinterTextBox Then
            min = minTemp.RH.Winter
            max = maxTemp.RH.Winter
        End If
        ' The bounds are inclusive: only values strictly below min or above max are refused.
        If value < min Or value > max Then
            Dim lowerMessage As String = _root.TextManager.GetText(11905)
            Dim upperMessage As String = _root.TextManager.GetFormattedText(11906, New String() {min.ToString(), max.ToString()})
            txt.SelectionStart = 0
            txt.SelectionLength = txt.TextLength
            MessageBox.Show(lowerMessage + vbNewLine + upperMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
            Exit Sub
        End If

        '相対湿度から湿球温度を求める処理
        Dim ct As New CalcTemperature
        Dim db As Double = 0
        Dim wb As Double = 0
        Dim rh As Double = 0
        Dim isSummer = False
        ' The season is decided by the sender. Any of the three summer boxes loads the summer set;
        ' every other sender loads the winter set.
        If sender Is dbSummerTextBox Or sender Is wbSummerTextBox Or sender Is rhSummerTextBox Then
            ' DB and WB pass through Localize.GetTemperature before the calculation, and RH is
            ' used as typed.
            db = Localize.GetTemperature(ConvertValue.ToDouble(Me.dbSummerTextBox.Text))
            wb = Localize.GetTemperature(ConvertValue.ToDouble(Me.wbSummerTextBox.Text))
            rh = ConvertValue.ToDouble(Me.rhSummerTextBox.Text)
            isSummer = True
        Else
            db = Localize.GetTemperature(ConvertValue.ToDouble(Me.dbWinterTextBox.Text))
            wb = Localize.GetTemperature(ConvertValue.ToDouble(Me.wbWinterTextBox.Text))
            rh = ConvertValue.ToDouble(Me.rhWinterTextBox.Text)
        End If
        '相対湿度から最大の湿球温度を求める
        If sender Is rhSummerTextBox Or sender Is rhWinterTextBox Then
            Dim senderText = DirectCast(sender, TextBox)
            ' When RH is edited, WB is recomputed only if the RH text is non-empty, numeric and
            ' above 0 after CInt. For an RH of 0, WB keeps the typed value, and RH is still
            ' written back.
            If senderText.Text.Length > 0 AndAlso IsNumeric(senderText.Text) AndAlso CInt(senderText.Text) > 0 Then
                wb = ct.GetWB(db, wb, rh)
            End If
        Else    '湿球温度が変更されたとき相対湿度を求める
            ' When DB or WB is edited, RH is recomputed from the two, so the three boxes stay
            ' consistent with one another.
            rh = ct.GetRH(db, wb)
        End If
        ' Only the edited season's three boxes are rewritten. DB and WB use the ConvertFormat of
        ' "0.0", and RH is shown as a whole number.
        If isSummer Then
            dbSummerTextBox.Text = db.ToString(ConvertFormat("0.0"))
            wbSummerTextBox.Text = wb.ToString(ConvertFormat("0.0"))
            rhSummerTextBox.Text = rh.ToString("0")
        Else
            dbWinterTextBox.Text = db.ToString(ConvertFormat("0.0"))
            wbWinterTextBox.Text = wb.ToString(ConvertFormat("0.0"))
            rhWinterTextBox.Text = rh.ToString("0")
        End If
    End Sub

    ''' <summary>
    ''' 系統名称 KeyPressイベント
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub systemNameTect_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' In 国内 mode the name is capped at 32 bytes in Shift_JIS, and Backspace always passes. The
        ' test appends the key to the end of the current text. If the result is over 32 bytes, the
        ' key is swallowed and the text is cut back character by character to the longest prefix
        ' that fits. Example: 31 bytes plus a 2-byte character makes 33, so the key is dropped and
        ' the original 31-byte text is kept.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            '最大文字数制限
            If e.KeyChar = Microsoft.VisualBasic.ControlChars.Back Then
                Exit Sub
            End If
            Dim newText As String = Me.systemNameTextBox.Text & e.KeyChar
            If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(newText) > 32 Then
                e.Handled = True
                Dim subStr As String = ""
                For i As Integer = newText.Length To 1 Step -1
                    subStr = newText.Substring(0, i)
                    If System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(subStr) <= 32 Then
                        systemNameTextBox.Text = subStr
                        Exit Sub
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' 数字入力以外の文字入力を制御
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub textBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' The RH boxes accept only digits and Backspace. The other numeric boxes also accept '.',
        ' '-' and ','. This filter sees typed characters only.
        If sender Is rhSummerTextBox Or sender Is rhWinterTextBox Then
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> Microsoft.VisualBasic.ControlChars.Back Then
                e.Handled = True
            End If
        Else
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And e.KeyChar <> Microsoft.VisualBasic.ControlChars.Back _
            And e.KeyChar <> "." And e.KeyChar <> "-" And e.KeyChar <> "," Then

                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' SetFormPosInScreen is also called from InitializeForm during construction; this runs it
    ''' again when the form loads.
    ''' </summary>
    Private Sub systemPropertyDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _root.AppConfig.SetFormPosInScreen(Me)
    End Sub

    ''' <summary>
    ''' 配管系統の保護反映
    ''' </summary>
    ''' <param name="isProtect">保護状態</param>
    ''' <param name="targets">コントロールコレクション</param>
    ''' <remarks></remarks>
    Private Sub refrectionTubingSystemProtect(ByVal isProtect As Boolean, ByVal targets As System.Windows.Forms.Control.ControlCollection)
        ' Recurses through every container, so controls inside tab pages and group boxes are
        ' reached at any depth.
        For Each ctr As System.Windows.Forms.Control In targets
            If TypeOf ctr Is System.Windows.Forms.TextBox OrElse TypeOf ctr Is System.Windows.Forms.NumericUpDown Then
                ctr.Enabled = Not isProtect
            End If
            If ctr.HasChildren Then
                refrectionTubingSystemProtect(isProtect, ctr.Controls)
            End If
        Next
    End Sub

#Region " フォーム "

    'フォームのサイズ保存
    Private _saveSize As New Size
    '＜フォームの設計サイズ＞
    Public Sub InitializeForm()
        ' _saveSize keeps the designer size and becomes the MinimumSize in this_Load, so the user
        ' cannot shrink the dialog below its designed layout.
        If (Me.DesignMode) Then Exit Sub

        'デザインサイズを保存しておく
        _saveSize = New Size(Me.Size.Width, Me.Size.Height)

        '画面内の位置をコンフィグへ通知する
        _root.AppConfig.SetFormPosInScreen(Me)
    End Sub

    ''' <summary>
    ''' The size is restored from the config, and the dialog is then centred on the main window with
    ''' integer division. Example: a main window at X 100 with width 1000 and a dialog 400 wide
    ''' gives 100 + (1000 - 400) \ 2 = 400.
    ''' </summary>
    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        If (Me.DesignMode) Then Exit Sub

        '最小サイズを設定する
        Me.MinimumSize = _saveSize

        'コンフィグからサイズ・位置を復元する
        Me.Size = _root.AppConfig.GetFormSize(Me)
        Me.Location = New Point(
            _root.MainWindow.Location.X + (_root.MainWindow.Width - Me.Size.Width) \ 2,
            _root.MainWindow.Location.Y + (_root.MainWindow.Height - Me.Size.Height) \ 2)

        ' This ends the wait cursor that the constructor started.
        _root.MainWindow.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Bounds are saved here only for the sizable border styles.
    ''' </summary>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            '位置とサイズをコンフィグへ通知する
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

    ''' <summary>
    ''' With no document given, the overload below falls back to _root.ActiveDocument. Both
    ''' overloads return False in design mode.
    ''' </summary>
    Public Function InitializeOfDialog() As Boolean
        If (Me.DesignMode) Then Return False

        Return InitializeOfDialog(Nothing)
    End Function

    ''' <summary>
    ''' Succeeds only when the main window exists. In that case it starts the wait cursor, replaces
    ''' _document (falling back to the active document for Nothing) and pins MinimumSize to the
    ''' current size.
    ''' </summary>
    Public Function InitializeOfDialog(ByVal document As Document) As Boolean
        If (Me.DesignMode) Then Return False

        Dim success As Boolean = False

        If Not _root.MainWindow Is Nothing Then
            _root.BeginWaitCursor()
            _document = document
            If _document Is Nothing Then _document = _root.ActiveDocument
            Me.MinimumSize = Me.Size
            success = True
        End If

        Return success
    End Function

#End Region

#Region " フィールド "

    ''' <summary>
    ''' _root and _document are set in the constructor. _document can be replaced by
    ''' InitializeOfDialog, and OnTemperatureValidating reads its ActiveSystem for the temperature
    ''' limits.
    ''' </summary>
    Protected _root As Root = Nothing
    Protected _document As Document = Nothing
    ''' <summary>
    ''' The system being edited. ErrorCheck reads its drawing mode, and floorListView_ItemCheck
    ''' reads its floor list.
    ''' </summary>
    Private _system As TubingSystem         '変更:2009/08/30
    ''' <summary>
    ''' True only while a select-all or deselect-all runs. It silences the per-floor message in
    ''' floorListView_ItemCheck, but the veto still applies.
    ''' </summary>
    Private _selectAllFlg As Boolean = False    'すべて選択操作フラグ

#End Region

#Region " フロア選択 "

    ''' <summary>
    ''' One handler serves both buttons: items are checked when the sender is selectAllFloorButton
    ''' and unchecked for deselectAllButton. During a deselect, floors that still hold shapes stay
    ''' checked through the ItemCheck veto.
    ''' </summary>
    Private Sub selectAllFloorButton_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles selectAllFloorButton.Click, deselectAllButton.Click

        _selectAllFlg = True
        Me.floorListView.BeginUpdate()
        For Each item As ListViewItem In Me.floorListView.Items
            item.Checked = sender Is selectAllFloorButton
        Next
        Me.floorListView.EndUpdate()
        _selectAllFlg = False
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the state changes, so setting NewValue back to Checked cancels an
    ''' uncheck. Only floors already in the system's FloorList are examined. A floor checked in this
    ''' session but not yet applied can be unchecked freely.
    ''' </summary>
    Private Sub floorListView_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles floorListView.ItemCheck
        If e.CurrentValue = CheckState.Checked AndAlso e.NewValue = CheckState.Unchecked Then
            '選択解除されようとしていたら
            '図面上にObjectが存在したらエラー
            '→チェックをキャンセルする
            For Each systemFloor As Floor In _system.FloorList.Values
                If (systemFloor.Key = DirectCast(Me.floorListView.Items(e.Index).Tag, Floor).Key) Then
                    If Not Me.FloorSelectCheck(systemFloor) Then
                        If _selectAllFlg = False Then
                            MessageBox.Show(String.Format(_root.TextManager.GetText(TextResourceKeys.画面_系統管理, 165), systemFloor.FloorName), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                        e.NewValue = CheckState.Checked
                        Exit Sub
                    End If
                End If
            Next
        End If
    End Sub    'フロア一覧_chack時に呼び出し

    ''' <summary>
    ''' フロア選択時にそのフロアに記載されているオブジェクトがあればメッセージ表示
    ''' </summary>
    ''' <param name="targetFloor">対象フロア</param>
    ''' <remarks>等号を"="から"is"に変えた</remarks>
    Private Function FloorSelectCheck(ByVal targetFloor As Floor) As Boolean
        ' Returns False at the first shape on the floor's page whose Tag is set and is not a
        ' PrintRange. A page with no shapes, or only untagged or print-range shapes, returns True
        ' and allows the floor to be removed.
        Dim result As Boolean = True

        For Each shape As Belnedex.DrawingObjects.SdoShape In targetFloor.Page.Shapes
            If shape.Tag IsNot Nothing AndAlso Not TypeOf (shape.Tag) Is Lorvolin.DocumentObjects.PrintRange Then
                result = False
                Return result
            End If
        Next
        Return result
    End Function    'フロアチェック

#End Region

End Class
End Namespace

' Copies the values edited in the indoor-unit property dialog back into document indoor units, and
' keeps the dialog's panel and remote-controller lists consistent with the chosen unit. One
' ReflectionInputData overload writes every field into a single unit. The other walks a drawing
' selection and writes a field only when that field was uniform across the selection or the user
' entered a value. When the unit choice changes, the main remote, main option, sub remote and sub
' option combos are rebuilt in that order, each later list reading the earlier one's selection
' through the GetSelect functions, and then the panel combo. Each controller row carries its key
' in column 2, and a dictionary keyed the same way lets the getters map the selected row back to a
' controller.
Imports System.Windows.Forms
Imports Lorvolin.Utilitys
Imports RmList = System.Collections.Generic.Dictionary(Of Integer, Lorvolin.FixedDataObjects.FixedRemoteController)

Namespace DialogObjects

    Partial Friend Class IndoorUnitProperty
        Inherits System.Windows.Forms.Form

#Region "反映処理"

        ''' <summary>
        ''' Writes every dialog field into one indoor unit unconditionally, unlike the selection
        ''' overload below. CDbl raises on text that is not numeric, so the temperature and
        ''' elevation boxes must already hold numbers when this runs.
        ''' </summary>
        Public Sub ReflectionInputData(ByVal iu As DocumentObjects.IndoorUnit)

            ' In 海外版 mode, a change of model clears the unit's capacity error flag. The comparison
            ' is by reference and must run before Master is overwritten below, otherwise old and
            ' new would always match.
            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                If iu.Master IsNot indoorUnitComboBox.SelectedItem Then
                    iu.IsCapacityError = False
                End If
            End If

            iu.Master = CType(indoorUnitComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnit)
            ' The division is taken from the chosen model rather than from the division combo, so
            ' the two always agree.
            iu.MasterDivision = iu.Master.Division

            ' Length is used as a Boolean here: any non-empty text sets Order, while an empty box
            ' leaves the unit's existing order untouched.
            If orderTextBox.Text.Length Then iu.Order = CInt(orderTextBox.Text)
            iu.RoomName = roomNameComboBox.Text

            iu.DrawingNumber = drawingNumberTextBox.Text

            ' A new Temperature object replaces the old one, whereas the selection overload edits
            ' the parts of the existing object in place.
            iu.Temperature = New Lorvolin.Temperature( _
                CDbl(dbSummerTextBox.Text), CDbl(dbWinterTextBox.Text), _
                CDbl(wbSummerTextBox.Text), CDbl(wbWinterTextBox.Text), _
                CDbl(rhSummerTextBox.Text), CDbl(rhWinterTextBox.Text))

            ' In 平面図 drawing mode this value is overwritten further down by the difference box, so
            ' the elevation box only takes effect in other modes.
            iu.Elevation = CDbl(elevationTextBox.Text)

            ' The combo item is cast to RemoteControllerItem and only its key is stored on the
            ' unit.
            iu.RemoteControllerKey = CType(remoteControllerComboBox.SelectedItem, PpgGlobalModule.RemoteControllerItem).Key

            iu.RelayBoard = relayBoardCheckBox.Checked
            ' With no sensor chosen, the unit gets the 空白 key instead of keeping its previous
            ' sensor.
            If Not _econaviComboBox.SelectedItem Is Nothing Then
                iu.EcoNaviKey = CType(_econaviComboBox.SelectedItem, PpgGlobalModule.EcoNaviSensorItem).Key
            Else
                iu.EcoNaviKey = PpgGlobalModule.EcoNaviSensorKeys.空白
            End If

            ' The count combo lists counts starting from one, so index 0 stores a count of 1 and
            ' index 2 stores 3.
            iu.RemoteControllerCount = remoteControllerCountComboBox.SelectedIndex + 1

            ' Only the extension radio button is read; any other state of the pair stores False.
            iu.Extension = extensionRadioButton.Checked

            ' In 平面図 mode the height above floor and the difference box value are written, and the
            ' text is converted implicitly on assignment.
            If iu.OwnerCollection.TubingSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                iu.HeightAboveFloor = aboveFloorTextBox.Text
                iu.Elevation = differenceOUTextBox.Text
            End If

            ''庫内パネル
            iu.Panel = GetSelectPanel()
            ''メインリモコン
            iu.MainRemoteController = GetSelectMainRm()
            ''メインリモコンオプション
            iu.MainRmOption = GetSelectMainRmOption()
            ''サブリモコン
            iu.SubRemoteController = GetSelectSubRm()
            ''サブリモコンオプション
            iu.SubRmOption = GetSelectSubRmOption()
        End Sub

        ''' <summary>
        ''' Applies the dialog to every indoor unit in a drawing selection; shapes whose Tag is not
        ''' an IndoorUnit are skipped. Each Various flag marks a field whose value differed across
        ''' the selection. Such a field is written only when the user filled it in, while a uniform
        ''' field is always written. For example, with two units whose summer DB differs and that
        ''' box left empty, each unit keeps its own value.
        ''' </summary>
        Public Sub ReflectionInputData(ByVal selection As Belnedex.DrawingObjects.SdoShapeSelection)

            For i As Integer = 0 To selection.Count - 1

                Dim s As Belnedex.DrawingObjects.SdoShape = selection.ItemAt(i)

                If TypeOf s.Tag Is DocumentObjects.IndoorUnit Then

                    Dim iu As DocumentObjects.IndoorUnit = CType(s.Tag, DocumentObjects.IndoorUnit)

                    ' Order is a per-unit number, so it is written only when exactly one shape is
                    ' selected; with several shapes every unit keeps its own order.
                    If selection.Count = 1 Then

                        iu.Order = ConvertValue.ToInt(Me.orderTextBox.Text)

                    End If

                    If Not Me._divisionVarious Or Me.divisionComboBox.SelectedItem IsNot Nothing Then

                        ' The division is looked up again in FixedDatas by the selected item's
                        ' key, so the unit refers to the shared master entry for that key.
                        iu.MasterDivision = FixedDataObjects.FixedDatas.IndoorUnitDivisons(CType(Me.divisionComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnitDivision).Key)

                    End If

                    If Not _modelNameVarious Or indoorUnitComboBox.SelectedItem IsNot Nothing Then

                        ' The same capacity-error reset as in the single-unit overload, but done
                        ' in every mode and compared against the FixedDatas entry about to be
                        ' assigned.
                        If Not iu.Master Is FixedDataObjects.FixedDatas.IndoorUnits(CType(Me.indoorUnitComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnit).Key) Then
                            iu.IsCapacityError = False
                        End If

                        iu.Master = FixedDataObjects.FixedDatas.IndoorUnits(CType(Me.indoorUnitComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnit).Key)

                    End If

                    If Not Me._drawingVarious Or Me.drawingNumberTextBox.Text.Length > 0 Then

                        ' The drawing number and room name follow the same rule: a differing value
                        ' with an empty box is left as each unit had it.
                        iu.DrawingNumber = Me.drawingNumberTextBox.Text

                    End If

                    If Not Me._roomNameVarious Or Me.roomNameComboBox.Text.Length > 0 Then

                        iu.RoomName = Me.roomNameComboBox.Text

                    End If

                    ' When neither radio button is checked the installation type was mixed and not
                    ' chosen, so each unit keeps its Extension value.
                    If Me.installationRadioButton.Checked Or Me.extensionRadioButton.Checked Then

                        iu.Extension = Me.extensionRadioButton.Checked

                    End If

                    If Not Me._sDBVarious Or Me.dbSummerTextBox.Text.Length > 0 Then

                        ' Assigns into the existing Temperature object, so only this one component
                        ' changes and the other five keep each unit's values.
                        iu.Temperature.DB.Summer = ConvertValue.ToDouble(dbSummerTextBox.Text)

                    End If

                    If Not Me._wDBVarious Or Me.dbWinterTextBox.Text.Length > 0 Then

                        iu.Temperature.DB.Winter = ConvertValue.ToDouble(dbWinterTextBox.Text)

                    End If

                    If Not Me._sWBVarious Or Me.wbSummerTextBox.Text.Length > 0 Then

                        iu.Temperature.WB.Summer = ConvertValue.ToDouble(wbSummerTextBox.Text)

                    End If

                    If Not Me._wWBVarious Or Me.wbWinterTextBox.Text.Length > 0 Then

                        iu.Temperature.WB.Winter = ConvertValue.ToDouble(wbWinterTextBox.Text)

                    End If

                    If Not Me._sRHVarious Or Me.rhSummerTextBox.Text.Length > 0 Then

                        iu.Temperature.RH.Summer = ConvertValue.ToDouble(rhSummerTextBox.Text)

                    End If

                    If Not Me._wRHVarious Or Me.rhWinterTextBox.Text.Length > 0 Then

                        iu.Temperature.RH.Winter = ConvertValue.ToDouble(rhWinterTextBox.Text)

                    End If

                    If Not Me._elevationVarious Or Me.elevationTextBox.Text.Length > 0 Then

                        ' Elevation follows the same empty-box rule, but in 平面図 mode it is written
                        ' again below from the difference box.
                        iu.Elevation = ConvertValue.ToDouble(Me.elevationTextBox.Text)

                    End If

                    ' An indeterminate checkbox stands for mixed values; a checked or unchecked
                    ' state is applied to every unit in the selection.
                    If Not Me._timerVarious Or Me.timerCheckBox.CheckState <> CheckState.Indeterminate Then

                        iu.Timer = Me.timerCheckBox.Checked

                    End If

                    If Not Me._relayBoardVarious Or Me.relayBoardCheckBox.CheckState <> CheckState.Indeterminate Then

                        iu.RelayBoard = Me.relayBoardCheckBox.Checked

                    End If

                    ' The remote key, sensor and count are written only when their combos have a
                    ' selection, so an empty combo keeps each unit's own value.
                    If Me.remoteControllerComboBox.SelectedItem IsNot Nothing Then 'remote-controler-automaticselect 20130827
                        iu.RemoteControllerKey = CType(Me.remoteControllerComboBox.SelectedItem, PpgGlobalModule.RemoteControllerItem).Key
                    End If

                    If Not Me._econaviComboBox.SelectedItem Is Nothing Then
                        iu.EcoNaviKey = CType(Me._econaviComboBox.SelectedItem, PpgGlobalModule.EcoNaviSensorItem).Key
                    End If

                    If Me.remoteControllerCountComboBox.SelectedItem IsNot Nothing Then

                        ' As in the single-unit overload, index 0 means a count of 1.
                        iu.RemoteControllerCount = Me.remoteControllerCountComboBox.SelectedIndex + 1

                    End If

                    ' In 平面図 mode both the height above floor and the elevation are taken from the
                    ' floor and difference boxes, replacing any elevation written above.
                    If iu.OwnerCollection.TubingSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then

                        If Not Me._elevationVarious Or Me.aboveFloorTextBox.Text.Length > 0 Then

                            iu.HeightAboveFloor = ConvertValue.ToDouble(Me.aboveFloorTextBox.Text)

                            iu.Elevation = ConvertValue.ToDouble(Me.differenceOUTextBox.Text)

                        End If

                    End If

                    ' In 海外版 mode, a unit fed by exactly one incoming item that is a Tube has
                    ' SizeUpBySinglePE2 run on that tube after its properties change.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then

                        If iu.InItems.Count = 1 Then

                            If TypeOf iu.InItems(0) Is DocumentObjects.Tube Then

                                Dim t As DocumentObjects.Tube = CType(iu.InItems(0), DocumentObjects.Tube)

                                t.SizeUpBySinglePE2()

                            End If

                        End If

                    End If

                    ''庫内パネル
                    If _panelC1Combo.Text IsNot Nothing Then
                        ' The panel and controller values come through the getters, which return
                        ' Nothing for the none row, so choosing none clears the unit's entry.
                        iu.Panel = GetSelectPanel()
                    End If
                    ''メインリモコン
                    If _mainRmC1Combo.Text IsNot Nothing Then
                        iu.MainRemoteController = GetSelectMainRm()
                    End If
                    ''メインリモコンオプション
                    If _mainRmOptionC1Combo.Text IsNot Nothing Then
                        iu.MainRmOption = GetSelectMainRmOption()
                    End If
                    ''サブリモコン

                    If _subRmC1Combo.Text IsNot Nothing Then
                        iu.SubRemoteController = GetSelectSubRm()
                    End If
                    ''サブリモコンオプション 2018/05/25

                    If _subRmOptionC1Combo.Text IsNot Nothing Then
                        iu.SubRmOption = GetSelectSubRmOption()
                    End If


                End If

            Next

        End Sub

#End Region

#Region "ユーティリティ"

        ''' <summary>
        ''' Rebuilds the panel combo from the panel types allowed for the selected unit, falling
        ''' back to its division's list when the unit defines none. It reselects the previous panel
        ''' when that panel is still offered. It does nothing in 国内 mode, where GetSelectPanel also
        ''' always returns Nothing.
        ''' </summary>
        Private Sub RefreshPanelCombo()
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then Exit Sub

            ' Read before the list and combo are cleared, because the getter depends on both.
            Dim oldPanel As FixedDataObjects.FixedRemoteController = GetSelectPanel()

            _panelList.Clear()
            _panelC1Combo.ClearItems()

            ' Row 0 is always the none entry. Controller rows follow in the order they are added
            ' to the dictionary, and the index restore below depends on that.
            _panelC1Combo.AddItem(item_None + ";" + item_None)

            ' Re-enabled on every rebuild, so a combo disabled by an earlier empty list becomes
            ' usable once panels are available again.
            _panelC1Combo.Enabled = True

            ' Both combos must hold typed selections; otherwise only the none row is offered and
            ' the combo ends up disabled.
            If (TypeOf divisionComboBox.SelectedItem Is FixedDataObjects.FixedIndoorUnitDivision) AndAlso (TypeOf indoorUnitComboBox.SelectedItem Is FixedDataObjects.FixedIndoorUnit) Then

                Dim indUnitDivi As FixedDataObjects.FixedIndoorUnitDivision = DirectCast(divisionComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnitDivision)
                Dim indUnit As FixedDataObjects.FixedIndoorUnit = DirectCast(indoorUnitComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnit)

                Dim AvailableList As New List(Of Integer)
                ' A non-empty unit list overrides the division list entirely; the two lists are
                ' not merged.
                If indUnit.RmPanelTypes.Count > 0 Then
                    AvailableList = indUnit.RmPanelTypes
                Else
                    AvailableList = indUnitDivi.RmPanelTypes
                End If

                For Each aj As Integer In AvailableList
                    ' Keys with no controller entry, or whose category is not コントローラパネル, are
                    ' dropped. A key repeated in the list would make Dictionary.Add raise.
                    If FixedDataObjects.FixedDatas.RemoteControllers.Contains(aj) AndAlso FixedDataObjects.FixedDatas.RemoteControllers(aj).CategoryKey = RemoteControllerKeys.コントローラパネル Then
                        Dim panel As FixedDataObjects.FixedRemoteController = FixedDataObjects.FixedDatas.RemoteControllers(aj)
                        _panelList.Add(panel.Key, panel)
                        ' The row format is model;category;key, and the getters parse column 2 as
                        ' the key to find the controller in the dictionary.
                        Dim s As String = panel.ModelNumber + ";" + panel.CategoryName + ";" & panel.Key
                        _panelC1Combo.AddItem(s)
                    End If
                Next

            End If

            If _panelList.Count = 0 Then

                _panelC1Combo.Text = item_None
                _panelC1Combo.Enabled = False

            Else

                If oldPanel IsNot Nothing AndAlso _panelList.ContainsKey(oldPanel.Key) Then

                    Dim list As New List(Of Integer)(_panelList.Keys)
                    ' The +1 skips the none row. If the old panel was the second panel added,
                    ' IndexOf gives 1 and row 2 is selected.
                    _panelC1Combo.SelectedIndex = list.IndexOf(oldPanel.Key) + 1

                Else

                    _panelC1Combo.Text = item_None

                End If

            End If

            InitPanelCombo()
        End Sub

        ''' <summary>
        ''' Rebuilds the main remote combo from all controllers. Each candidate starts as available
        ''' and is then excluded if it is a panel, a wireless sender, a zone controller set item,
        ''' limited to other outdoor divisions, not combinable with the unit's division, or hidden.
        ''' The commit handler is detached while rows are replaced and reattached at the end.
        ''' </summary>
        Private Sub RefreshMainRemoteCombo()

            RemoveHandler _mainRmC1Combo.SelectionChangeCommitted, AddressOf _mainRmC1Combo_SelectionChangeCommitted

            Dim oldRemote As FixedDataObjects.FixedRemoteController = GetSelectMainRm()

            _mainRmList.Clear()
            _mainRmC1Combo.ClearItems()

            _mainRmC1Combo.AddItem(item_None + ";" + item_None)

            ' DirectCast yields Nothing when no unit is chosen, and in that case the unit-division
            ' rule below is skipped.
            Dim indoorUnit As FixedDataObjects.FixedIndoorUnit = DirectCast(indoorUnitComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnit)

            For Each remote As FixedDataObjects.FixedRemoteController In FixedDataObjects.FixedDatas.RemoteControllers

                Dim isAvailable As Boolean = True

                'パネルの場合
                If remote.CategoryKey = RemoteControllerKeys.コントローラパネル Then isAvailable = False

                '子機の場合
                If remote.IsWirelessSender = True Then isAvailable = False

                'ゾーンコントローラー
                If remote.ZoneControllerSetFlag = True Then isAvailable = False

                '室外機との適用判定
                If remote.SelectableOutdoorUnitDivisionKeys.Count > 0 Then
                    ' An empty SelectableOutdoorUnitDivisionKeys means no restriction; a non-empty
                    ' list must contain the active system's outdoor division key.
                    If Not remote.SelectableOutdoorUnitDivisionKeys.Contains(_activeSystem.OutdoorUnitDivision.Key) Then
                        isAvailable = False
                    End If
                End If


                If indoorUnit IsNot Nothing Then
                    'リモコン不要機種の場合
                    If remote.NotCombinedIndoorUnitDivisions.Contains(indoorUnit.DivisionKey) Then
                        isAvailable = False
                    End If
                End If

                If isAvailable AndAlso remote.HideFlag = False Then
                    _mainRmList.Add(remote.Key, remote)
                    Dim s As String = remote.ModelNumber + ";" + remote.CategoryName + ";" & remote.Key
                    _mainRmC1Combo.AddItem(s)

                End If

            Next

            If _mainRmList.Count = 0 Then

                _mainRmC1Combo.Text = item_None

            Else

                If oldRemote IsNot Nothing AndAlso _mainRmList.ContainsKey(oldRemote.Key) Then

                    Dim list As New List(Of Integer)(_mainRmList.Keys)
                    ' Uses the same none-row offset as the panel combo, and relies on the
                    ' dictionary's keys coming back in the order they were added.
                    _mainRmC1Combo.SelectedIndex = list.IndexOf(oldRemote.Key) + 1

                Else

                    _mainRmC1Combo.Text = item_None

                End If

            End If

            InitMainRmCombo()
            AddHandler _mainRmC1Combo.SelectionChangeCommitted, AddressOf _mainRmC1Combo_SelectionChangeCommitted

        End Sub

        ''' <summary>
        ''' Rebuilds the main option combo, whose contents depend on the main remote chosen now, so
        ''' RefreshMainRemoteCombo must run first.
        ''' </summary>
        Private Sub RefreshMainRemoteOptionCombo()

            RemoveHandler _mainRmOptionC1Combo.SelectionChangeCommitted, AddressOf _mainRmOptionC1Combo_SelectionChangeCommitted

            Dim oldRemote As FixedDataObjects.FixedRemoteController = GetSelectMainRmOption()

            _mainRmOptionList.Clear()
            _mainRmOptionC1Combo.ClearItems()

            _mainRmOptionC1Combo.AddItem(item_None + ";" + item_None)

            Dim indoorUnit As FixedDataObjects.FixedIndoorUnit = DirectCast(indoorUnitComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnit)

            Dim mainRemote As FixedDataObjects.FixedRemoteController = GetSelectMainRm()

            'ワイヤレスレシーバーが既定かどうか
            Dim isWirelessReceiver As Boolean = False

            ' Having no main remote counts as wireless receiver mode, so wireless senders are
            ' offered in that case as well.
            If mainRemote Is Nothing OrElse mainRemote.IsWirelessReceiver = True Then
                isWirelessReceiver = True
            End If

            'ゾーンコントローラかどうか
            Dim isZoneController As Boolean = False

            If mainRemote IsNot Nothing AndAlso mainRemote.IsZoneController = True Then
                isZoneController = True
            End If
            ' Receiver mode wins: a main remote flagged both as receiver and as zone controller is
            ' treated only as a receiver.
            If isWirelessReceiver = True Then isZoneController = False

            If isZoneController = True Then
                rmMainOptionLabel.Text = _root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 192)
                ' Zone controller mode removes the none row added above, so this list has no none
                ' entry and its indexes are not shifted.
                _mainRmOptionC1Combo.ClearItems()
            Else
                rmMainOptionLabel.Text = _root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 189)
            End If

            For Each remote As FixedDataObjects.FixedRemoteController In FixedDataObjects.FixedDatas.RemoteControllers

                ' Unlike the main and sub lists, candidates here start unavailable and are
                ' admitted only by one of the two rules below.
                Dim isAvailable As Boolean = False

                'ワイヤレスレシーバーの場合
                If isWirelessReceiver = True AndAlso remote.IsWirelessSender = True Then isAvailable = True

                'ゾーンコントローラの場合
                If isZoneController = True AndAlso remote.ZoneControllerSetFlag = True AndAlso mainRemote IsNot Nothing Then
                    ' A zone controller set item is offered only when its ZoneControllerMainKeys
                    ' contains the chosen main remote's key.
                    If remote.ZoneControllerMainKeys.Contains(mainRemote.Key) = True Then isAvailable = True
                End If

                If isAvailable AndAlso remote.HideFlag = False Then
                    _mainRmOptionList.Add(remote.Key, remote)
                    Dim s As String = remote.ModelNumber + ";" + remote.CategoryName + ";" & remote.Key
                    _mainRmOptionC1Combo.AddItem(s)

                End If

            Next

            ' When nothing qualifies, the combo and its label are disabled and show none.
            If _mainRmOptionList.Count = 0 Then

                SetC1ComboEnable(_mainRmOptionC1Combo, False)
                rmMainOptionLabel.Enabled = False
                _mainRmOptionC1Combo.Text = item_None

            Else
                SetC1ComboEnable(_mainRmOptionC1Combo, True)
                rmMainOptionLabel.Enabled = True

                If oldRemote IsNot Nothing AndAlso _mainRmOptionList.ContainsKey(oldRemote.Key) Then

                    Dim list As New List(Of Integer)(_mainRmOptionList.Keys)
                    ' The offset follows whether the none row exists. In zone mode, IndexOf 0
                    ' selects row 0; otherwise it selects row 1.
                    _mainRmOptionC1Combo.SelectedIndex = list.IndexOf(oldRemote.Key) + If(isZoneController, 0, 1)

                Else

                    _mainRmOptionC1Combo.Text = item_None

                End If

            End If

            InitMainRmOptionCombo()

            AddHandler _mainRmOptionC1Combo.SelectionChangeCommitted, AddressOf _mainRmOptionC1Combo_SelectionChangeCommitted

        End Sub

        ''' <summary>
        ''' Rebuilds the sub remote combo. It reads the current main remote, so it must run after
        ''' RefreshMainRemoteCombo.
        ''' </summary>
        Private Sub RefreshSubRemoteCombo()

            RemoveHandler _subRmC1Combo.SelectionChangeCommitted, AddressOf _subRmC1Combo_SelectionChangeCommitted

            Dim oldRemote As FixedDataObjects.FixedRemoteController = GetSelectSubRm()

            _subRmList.Clear()
            _subRmC1Combo.ClearItems()

            _subRmC1Combo.AddItem(item_None + ";" + item_None)

            Dim indoorUnit As FixedDataObjects.FixedIndoorUnit = DirectCast(indoorUnitComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnit)

            Dim mainRemote As FixedDataObjects.FixedRemoteController = GetSelectMainRm()

            For Each remote As FixedDataObjects.FixedRemoteController In FixedDataObjects.FixedDatas.RemoteControllers
                Dim isAvailable As Boolean = True

                'パネルの場合
                If remote.CategoryKey = RemoteControllerKeys.コントローラパネル Then isAvailable = False

                ''When PAW-23FA2 is selected, main remote of subremote isn't displayed in section of main remote.
                'subremote is displayed when other main remote does not include it, but is not displayed on main section.
                If mainRemote Is Nothing OrElse Not (mainRemote.CombinedRemoConKeys.Contains(remote.Key)) OrElse Not (remote.CombinedRemoConKeys.Contains(mainRemote.Key)) Then
                    ' A candidate must list the main remote in its CombinedRemoConKeys and the
                    ' main remote must list it back; with no main remote, nothing passes this
                    ' rule.
                    isAvailable = False
                End If

                'メイン専用リモコン
                If remote.IsMainOnly = True Then

                    'リモコン不要機種の場合

                    If Not indoorUnit Is Nothing Then

                        ' Main-only controllers are offered as sub remotes only for unit divisions
                        ' listed in CancelMainOnlyInDiviKeys, and never when no unit is chosen.
                        If remote.CancelMainOnlyInDiviKeys.Contains(indoorUnit.DivisionKey) = False Then

                            isAvailable = False

                        End If

                    Else

                        isAvailable = False

                    End If

                End If

                'ワイヤレスレシーバーの場合
                If remote.IsWirelessSender = True Then isAvailable = False

                'T10が必要な場合
                If remote.IsNeedT10 = True Then
                    ' A T10-needing candidate is dropped when the main remote also needs T10, so
                    ' two such controllers are never paired.
                    If mainRemote IsNot Nothing Then
                        If mainRemote.IsNeedT10 = True Then
                            isAvailable = False
                        End If
                    End If
                End If

                '室外機との適用判定
                If remote.SelectableOutdoorUnitDivisionKeys.Count > 0 Then
                    If Not remote.SelectableOutdoorUnitDivisionKeys.Contains(_activeSystem.OutdoorUnitDivision.Key) Then
                        isAvailable = False
                    End If
                End If

                If indoorUnit IsNot Nothing Then
                    'リモコン不要機種の場合
                    If remote.NotCombinedIndoorUnitDivisions.Contains(indoorUnit.DivisionKey) Then
                        isAvailable = False
                    End If
                End If

                If isAvailable AndAlso remote.HideFlag = False Then
                    _subRmList.Add(remote.Key, remote)
                    ' The key is repeated as a fourth field, but GetSelectSubRm reads only column
                    ' 2.
                    Dim s As String = remote.ModelNumber + ";" + remote.CategoryName + ";" & remote.Key & ";" & remote.Key
                    _subRmC1Combo.AddItem(s)

                End If

            Next

            If _subRmList.Count = 0 Then

                'サブリモコンの文字は常に有効
                SetC1ComboEnable(_subRmC1Combo, False)
                ' RefreshSubRemoteOptionCombo reads the combo's enabled state set here, so the two
                ' refreshes must stay in this order.
                rmSubLabel.Enabled = False
                _subRmC1Combo.Text = item_None

            Else
                SetC1ComboEnable(_subRmC1Combo, True)
                rmSubLabel.Enabled = True

                If oldRemote IsNot Nothing AndAlso _subRmList.ContainsKey(oldRemote.Key) Then

                    Dim list As New List(Of Integer)(_subRmList.Keys)
                    ' Uses the same +1 none-row offset as the other combos.
                    _subRmC1Combo.SelectedIndex = list.IndexOf(oldRemote.Key) + 1

                Else


                    _subRmC1Combo.Text = item_None

                End If

            End If

            InitSubRmCombo()

            AddHandler _subRmC1Combo.SelectionChangeCommitted, AddressOf _subRmC1Combo_SelectionChangeCommitted

        End Sub

        ''' <summary>
        ''' Rebuilds the sub option combo. It offers wireless senders only when the sub remote combo
        ''' is enabled and either no sub remote is chosen or the chosen one is a wireless receiver.
        ''' </summary>
        Private Sub RefreshSubRemoteOptionCombo()

            RemoveHandler _subRmOptionC1Combo.SelectionChangeCommitted, AddressOf _subRmOptionC1Combo_SelectionChangeCommitted

            Dim oldRemote As FixedDataObjects.FixedRemoteController = GetSelectSubRmOption()

            _subRmOptionList.Clear()
            _subRmOptionC1Combo.ClearItems()

            _subRmOptionC1Combo.AddItem(item_None + ";" + item_None)

            Dim indoorUnit As FixedDataObjects.FixedIndoorUnit = DirectCast(indoorUnitComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnit)

            Dim subRemote As FixedDataObjects.FixedRemoteController = GetSelectSubRm()

            Dim isWirelessReceiver As Boolean = False

            If subRemote Is Nothing OrElse subRemote.IsWirelessReceiver = True Then
                ' A disabled sub remote combo means no sub remote can be used, so no senders are
                ' offered for it.
                If _subRmC1Combo.Enabled = True Then
                    isWirelessReceiver = True
                End If
            End If


            For Each remote As FixedDataObjects.FixedRemoteController In FixedDataObjects.FixedDatas.RemoteControllers

                Dim isAvailable As Boolean = False


                'ワイヤレスレシーバーの場合
                If isWirelessReceiver = True AndAlso remote.IsWirelessSender = True Then isAvailable = True

                If isAvailable AndAlso remote.HideFlag = False Then
                    _subRmOptionList.Add(remote.Key, remote)
                    Dim s As String = remote.ModelNumber + ";" + remote.CategoryName + ";" & remote.Key
                    _subRmOptionC1Combo.AddItem(s)
                End If

            Next

            ' An empty list disables the combo and its label, which also happens whenever receiver
            ' mode was not reached above.
            If _subRmOptionList.Count = 0 Then

                SetC1ComboEnable(_subRmOptionC1Combo, False)
                rmSubOptionLabel.Enabled = False

                _subRmOptionC1Combo.Text = item_None

            Else
                SetC1ComboEnable(_subRmOptionC1Combo, True)
                rmSubOptionLabel.Enabled = True

                If oldRemote IsNot Nothing AndAlso _subRmOptionList.ContainsKey(oldRemote.Key) Then

                    Dim list As New List(Of Integer)(_subRmOptionList.Keys)
                    _subRmOptionC1Combo.SelectedIndex = list.IndexOf(oldRemote.Key) + 1

                Else

                    _subRmOptionC1Combo.Text = item_None

                End If

            End If

            InitSubRmOptionCombo()

            AddHandler _subRmOptionC1Combo.SelectionChangeCommitted, AddressOf _subRmOptionC1Combo_SelectionChangeCommitted

        End Sub


        ''' <summary>
        ''' This helper is used for the option and sub combos; RefreshPanelCombo sets Enabled on its
        ''' combo directly.
        ''' </summary>
        Private Sub SetC1ComboEnable(cb As C1.Win.C1List.C1Combo, enable As Boolean)
            cb.Enabled = enable
        End Sub

        ''' <summary>
        ''' Maps the selected row to a panel by parsing column 2 as an integer key and looking it up
        ''' in _panelList. A row whose column 2 is not a key in the list gives Nothing, and the none
        ''' row has only two fields.
        ''' </summary>
        Private Shadows Function GetSelectPanel() As FixedDataObjects.FixedRemoteController ''選択したパネル
            Dim retVal As FixedDataObjects.FixedRemoteController = Nothing
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                Return Nothing
            End If
            Dim idx As Integer

            If _panelC1Combo.GetItemText(_panelC1Combo.SelectedIndex, 2) IsNot Nothing Then
                If Integer.TryParse(_panelC1Combo.GetItemText(_panelC1Combo.SelectedIndex, 2), idx) AndAlso _panelList.ContainsKey(idx) Then
                    retVal = _panelList(idx)
                End If
            End If
            Return retVal
        End Function

        ''' <summary>
        ''' The same column-2 lookup as GetSelectPanel, against the main remote list, in every
        ''' application mode.
        ''' </summary>
        Private Shadows Function GetSelectMainRm() As FixedDataObjects.FixedRemoteController 'メインリモコン

            Dim retVal As FixedDataObjects.FixedRemoteController = Nothing
            Dim idx As Integer

            If _mainRmC1Combo.GetItemText(_mainRmC1Combo.SelectedIndex, 2) IsNot Nothing Then
                If Integer.TryParse(_mainRmC1Combo.GetItemText(_mainRmC1Combo.SelectedIndex, 2), idx) AndAlso _mainRmList.ContainsKey(idx) Then
                    retVal = _mainRmList(idx)
                End If
            End If

            Return retVal

        End Function

        ''' <summary>
        ''' The same column-2 lookup against the main option list; in zone mode no none row exists,
        ''' so row 0 is a real option.
        ''' </summary>
        Private Shadows Function GetSelectMainRmOption() As FixedDataObjects.FixedRemoteController 'メインリモコンオプション

            Dim retVal As FixedDataObjects.FixedRemoteController = Nothing
            Dim idx As Integer

            If _mainRmOptionC1Combo.GetItemText(_mainRmOptionC1Combo.SelectedIndex, 2) IsNot Nothing Then
                If Integer.TryParse(_mainRmOptionC1Combo.GetItemText(_mainRmOptionC1Combo.SelectedIndex, 2), idx) AndAlso _mainRmOptionList.ContainsKey(idx) Then
                    retVal = _mainRmOptionList(idx)
                End If
            End If

            Return retVal

        End Function

        ''' <summary>
        ''' The same column-2 lookup against the sub remote list; the repeated fourth field is
        ''' ignored.
        ''' </summary>
        Private Shadows Function GetSelectSubRm() As FixedDataObjects.FixedRemoteController   'subリモコン

            Dim retVal As FixedDataObjects.FixedRemoteController = Nothing
            Dim idx As Integer

            If _subRmC1Combo.GetItemText(_subRmC1Combo.SelectedIndex, 2) IsNot Nothing Then
                If Integer.TryParse(_subRmC1Combo.GetItemText(_subRmC1Combo.SelectedIndex, 2), idx) AndAlso _subRmList.ContainsKey(idx) Then
                    retVal = _subRmList(idx)
                End If
            End If

            Return retVal

        End Function

        ''' <summary>
        ''' The same column-2 lookup against the sub option list.
        ''' </summary>
        Private Shadows Function GetSelectSubRmOption() As FixedDataObjects.FixedRemoteController   'subリモコンオプション

            Dim retVal As FixedDataObjects.FixedRemoteController = Nothing
            Dim idx As Integer

            If _subRmOptionC1Combo.GetItemText(_subRmOptionC1Combo.SelectedIndex, 2) IsNot Nothing Then
                If Integer.TryParse(_subRmOptionC1Combo.GetItemText(_subRmOptionC1Combo.SelectedIndex, 2), idx) AndAlso _subRmOptionList.ContainsKey(idx) Then
                    retVal = _subRmOptionList(idx)
                End If
            End If

            Return retVal

        End Function


#End Region

#Region "イベント"

        ''' <summary>
        ''' A division change re-initialises the unit, remote and sensor combos before rebuilding
        ''' the panel combo, which needs both the division and unit selections.
        ''' </summary>
        Private Sub divisionComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles divisionComboBox.SelectedIndexChanged

            Me.InitializeIndoorUnitComboBox()

            Me.InitializeRemoteControllerComboBox()

            Me.InitializeEcoNaviSensorComboBox()
            RefreshPanelCombo()

        End Sub

        ''' <summary>
        ''' Shows the chosen model's horsepower and capacity and redraws its picture. It then
        ''' rebuilds the remote combos in dependency order, each option list after the remote it
        ''' depends on and the sub remote after the main remote.
        ''' </summary>
        Private Sub indoorUnitComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles indoorUnitComboBox.SelectedIndexChanged

            If Me.indoorUnitComboBox.SelectedItem Is Nothing Then

                Me.horsePowerValueLabel.Text = ""
                Me.capacityValueLabel.Text = ""

            Else

                Dim im As FixedDataObjects.FixedIndoorUnit = CType(Me.indoorUnitComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnit)

                Me.horsePowerValueLabel.Text = im.HorsePower.ToString("0.0")
                ' Capacity uses the 50 Hz or 60 Hz cooling value, chosen by the document's cycle
                ' setting and shown with one decimal, for example 5.6.
                Me.capacityValueLabel.Text = (If(Me._root.ActiveDocument.Properties.Cycle = DocumentObjects.CycleKeys.Hz50, im.Cool50Hz, im.Cool60Hz)).ToString("0.0")

                ' The unit label is moved to the value label's right edge so it follows the width
                ' of the number.
                Me.capacityUnitLabel.Location = New System.Drawing.Point(Me.capacityValueLabel.Right, Me.capacityValueLabel.Top)

            End If

            Me.indoorUnitPictureBox.Refresh()

            RefreshMainRemoteCombo()
            RefreshMainRemoteOptionCombo()
            RefreshSubRemoteCombo()
            RefreshSubRemoteOptionCombo()
            RefreshPanelCombo()
        End Sub

        ''' <summary>
        ''' Draws the unit's image, or the division's image when no unit is chosen, scaled to fit
        ''' the box with its aspect ratio kept and centred.
        ''' </summary>
        Private Sub indoorUnitPictureBox_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles indoorUnitPictureBox.Paint

            Dim rect As Rectangle = Me.indoorUnitPictureBox.DisplayRectangle
            e.Graphics.Clear(Me.indoorUnitPictureBox.BackColor)

            Dim imageKey As String = ""

            If Not Me.indoorUnitComboBox.SelectedItem Is Nothing Then

                imageKey = DirectCast(Me.indoorUnitComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnit).ImageKey

            ElseIf Not Me.divisionComboBox.SelectedItem Is Nothing Then

                imageKey = DirectCast(Me.divisionComboBox.SelectedItem, FixedDataObjects.FixedIndoorUnitDivision).ImageKey

            End If

            ' Length is used as a Boolean: an empty key, meaning no unit and no division, leaves
            ' only the cleared background.
            If imageKey.Length Then

                Dim image As Image = Me._root.ImageManager.GetImage(imageKey)

                Dim size As System.Drawing.Rectangle = New System.Drawing.Rectangle()

                Dim ratio As Double = CDbl(rect.Width) / CDbl(rect.Height)

                ' Example: for a 200 x 100 box and a 400 x 100 image, 100 x 4 = 400 exceeds 200,
                ' so the image is drawn at 200 x 50 and placed at (0, 25).
                If rect.Height * (CDbl(image.Width) / CDbl(image.Height)) > rect.Width Then
                    size.Width = rect.Width
                    size.Height = CInt(rect.Width * (CDbl(image.Height) / CDbl(image.Width)))
                Else
                    size.Height = rect.Height
                    size.Width = CInt((size.Height * (CDbl(image.Width) / CDbl(image.Height))))
                End If

                size.X = CInt((rect.Width - size.Width)) \ 2
                size.Y = CInt((rect.Height - size.Height)) \ 2

                e.Graphics.DrawImage(image, size.X, size.Y, size.Width, size.Height)

            End If

        End Sub

        ''' <summary>
        ''' Stores the dialog's bounds through AppConfig whenever it closes, whatever the dialog
        ''' result.
        ''' </summary>
        Private Sub IndoorUnitProperty_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

            Me._root.AppConfig.SetFormBounds(Me)

        End Sub


        ''' <summary>
        ''' Refuses to close until a model is chosen, unless the model varied across a
        ''' multi-selection and may stay unset. Validate runs pending control validation before the
        ''' range check reads the boxes.
        ''' </summary>
        Private Sub okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okButton.Click

            If (Not _modelNameVarious) And indoorUnitComboBox.SelectedItem Is Nothing Then
                MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_室内機設定, TestResourceOffsetKeys.Message, 0), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Me.Validate()

            'エラーチェック 2013/11/21 室内外機高低差
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                ' The range check applies only in 国内 mode; on failure the dialog stays open with
                ' no result set.
                If Not ErrorCheck() Then Return

            End If

            ' The angle is copied into _angleWork only when it was uniform across the selection;
            ' otherwise the work value is left as it was.
            If Not _angleVarious Then _angleWork = Convert.ToDouble(angleUpDown.Value)
            Me.DialogResult = DialogResult.OK
            Me.Close()

        End Sub

#End Region

#Region "エラーチェック 2013/11/21 室内外機高低差"

        ''' <summary>
        ''' Checks the elevation box and then the difference box against the same lower and upper
        ''' limits taken from LimitValues. It returns False at the first box for which NumberCheck
        ''' returns False.
        ''' </summary>
        Private Function ErrorCheck() As Boolean

            Dim retVal As Boolean = True

            '室内外機高低差
            If Not NumberCheck(elevationTextBox, 1, ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues(PpgGlobalModule.LimitValueKeys.室内外機高低差の下限値)), ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues(PpgGlobalModule.LimitValueKeys.室内外機高低差の上限値)), "室内外機高低差") Then Return False

            '室内外機高低差
            If Not NumberCheck(differenceOUTextBox, 1, ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues(PpgGlobalModule.LimitValueKeys.室内外機高低差の下限値)), ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues(PpgGlobalModule.LimitValueKeys.室内外機高低差の上限値)), "室内外機高低差") Then Return False

            Return retVal

        End Function

#End Region

    End Class

End Namespace

' Loads one indoor unit's settings into the property dialog and builds the lists its combo boxes
' offer. The Initialize* and Init* methods fill or style each list from fixed master data, the
' active system's drawing mode, the outdoor units and the application mode. SetIndoorUnitSetting
' then copies values from _indoorUnit into the controls. Each "Various" flag makes a field show
' blank, indeterminate or unselected instead. The remote controller C1 combos depend on the
' dictionaries created in InitializeConboLists and on the Refresh* calls that are made between the
' selections.
Option Explicit On

Imports C1.Win.C1Command
Imports C1.Win.C1List
Imports System.Collections.Generic
Imports Talvato.CalculationObjects
Imports Belnedex.DrawingObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.DocumentObjects

Namespace DialogObjects

    Partial Friend Class IndoorUnitProperty
        Inherits Form

#Region "プライベートメソッド"

        ''' <summary>
        ''' 室内機セットグループボックスの値設定処理
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetIndoorUnitSetting()
            ' The order number is written only when its text box is enabled; otherwise the box
            ' keeps whatever text it already has.
            If orderTextBox.Enabled Then
                orderTextBox.Text = Me._indoorUnit.Order.ToString()
            End If

            '室内機の基準高さテキストボックスの値
            systemSettingValueLabel.Text = Me._activeSystem.Elevation.ToString(ConvertFormat("0.0"))

            '部門
            divisionComboBox.SelectedItem = If(Me._divisionVarious, Nothing, Me._indoorUnit.MasterDivision)

            '室内機名称
            indoorUnitComboBox.SelectedItem = If(Me._modelNameVarious, Nothing, Me._indoorUnit.Master)

            '図面表現文字列
            drawingNumberTextBox.Text = If(Me._drawingVarious, "", Me._indoorUnit.DrawingNumber)

            'ルーム名
            roomNameComboBox.Text = If(Me._roomNameVarious, "", Me._indoorUnit.RoomName)

            '冷房室内温度
            dbSummerTextBox.Text = If(Me._sDBVarious, "", Me._indoorUnit.Temperature.DB.Summer.ToString(ConvertFormat("0.0")))

            '暖房室内温度
            dbWinterTextBox.Text = If(Me._wDBVarious, "", Me._indoorUnit.Temperature.DB.Winter.ToString(ConvertFormat("0.0")))

            '冷房室内湿球温度
            wbSummerTextBox.Text = If(Me._sWBVarious, "", Me._indoorUnit.Temperature.WB.Summer.ToString(ConvertFormat("0.0")))

            '暖房室内湿球温度
            wbWinterTextBox.Text = If(Me._wWBVarious, "", Me._indoorUnit.Temperature.WB.Winter.ToString(ConvertFormat("0.0")))

            '冷房室内相対湿度
            rhSummerTextBox.Text = If(Me._sRHVarious, "", Me._indoorUnit.Temperature.RH.Summer.ToString("0"))

            '暖房室内相対湿度
            rhWinterTextBox.Text = If(Me._wRHVarious, "", Me._indoorUnit.Temperature.RH.Winter.ToString("0"))

            'EL.
            elevationTextBox.Text = If(Me._elevationVarious, "", Me._indoorUnit.Elevation.ToString(ConvertFormat("0.0")))

            '床上げ寸法
            If Me._elevationVarious Then
                ' When elevations vary, all three height-related boxes are blanked by hand,
                ' because the validating logic used in the other branch is skipped.
                aboveFloorTextBox.Text = ""
                aboveGroundTextBox.Text = ""
                differenceOUTextBox.Text = ""
            Else
                ' Only the height above floor is written here; the Validating handler is then
                ' called directly with no sender so that whatever it derives from this value runs
                ' now, not when the user leaves the box.
                aboveFloorTextBox.Text = Me._indoorUnit.HeightAboveFloor.ToString(ConvertFormat("0.0"))
                aboveFloorTextBox_Validating(Nothing, New System.EventArgs)
            End If

            '施工台ラジオボタン
            If Not Me._extensionVarious Then
                ' If the extension flag varies, neither radio button is set and both keep their
                ' current state.
                If Me._indoorUnit.Extension Then
                    extensionRadioButton.Checked = True
                Else
                    installationRadioButton.Checked = True
                End If
            End If

            'タイマーチェックボックス
            If Me._timerVarious Then
                ' Indeterminate is used as the third state to show that some of the edited units
                ' have a timer and some do not.
                timerCheckBox.CheckState = CheckState.Indeterminate
            Else
                timerCheckBox.Checked = Me._indoorUnit.Timer
            End If

            '中間スイッチチェックボックス
            If Me._relayBoardVarious Then
                relayBoardCheckBox.CheckState = CheckState.Indeterminate
            Else
                relayBoardCheckBox.Checked = Me._indoorUnit.RelayBoard
            End If

            'リモコンコンボボックス
            With remoteControllerComboBox
                If Me._remoconVarious Then
                    .SelectedItem = Nothing
                Else
                    ' Items are matched by Key, not by reference, because the combo holds
                    ' RemoteControllerItem objects that are separate from the unit's stored key;
                    ' if no key matches, the selection is left unchanged.
                    For Each item As RemoteControllerItem In .Items
                        If item.Key = Me._indoorUnit.RemoteControllerKey Then .SelectedItem = item : Exit For
                    Next
                End If
            End With

            ' The count list is rebuilt each time with the strings "1" and "2", so an index maps
            ' to a count minus one.
            With remoteControllerCountComboBox
                .Items.Clear()
                For i As Integer = 1 To 2
                    .Items.Add(i.ToString())
                Next
                If Me._remoconCountVarious Then
                    .SelectedItem = Nothing
                ElseIf Me._indoorUnit.RemoteControllerCount > 0 Then
                    '台数選択時のデフォルト値変更
                    .SelectedIndex = Me._indoorUnit.RemoteControllerCount - 1
                End If
            End With

            'エコナビコンボボックス
            With _econaviComboBox
                If Me._econaviVarious Then
                    .SelectedItem = Nothing
                Else
                    ' As with the remote controller combo, the sensor is found by comparing Key
                    ' values against the unit's EcoNaviKey.
                    For Each item As EcoNaviSensorItem In .Items
                        If item.Key = Me._indoorUnit.EcoNaviKey Then .SelectedItem = item : Exit For
                    Next
                End If
            End With

            '角度
            If Me._angleVarious Then
                ' A varying angle disables the spinner and shows 0, so the user cannot type one
                ' angle for every unit by accident.
                Me.angleUpDown.Enabled = False
                Me.angleUpDown.Value = 0
            Else
                ' The working angle is rounded to one decimal through formatting and then
                ' converted to Decimal for the spinner; for example, 45.26 becomes "45.3" and then
                ' 45.3. Formatting and parsing both use the current culture.
                Me.angleUpDown.Value = CDec(Me._angleWork.ToString("0.0"))
            End If

            ' The control panel combo is used only in the overseas mode; in other modes
            ' InitPanelCombo has already hidden it.
            If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                '海外

                '室内機でコントロールパネルの使用可・不可をチェック
                Me.RefreshPanelCombo()

                'コントロールパネルコンボの選択値を設定
                If Me._indoorUnit IsNot Nothing AndAlso Me._indoorUnit.Panel IsNot Nothing AndAlso Me._panelList.ContainsKey(Me._indoorUnit.Panel.Key) Then
                    Dim list As New List(Of Integer)(Me._panelList.Keys)
                    ' The index is the key's position in the dictionary's key enumeration plus
                    ' one, because index 0 is used for the no-selection row; for example, keys
                    ' {10, 20, 30} and a panel key of 20 give IndexOf 1 and SelectedIndex 2.
                    Me._panelC1Combo.SelectedIndex = list.IndexOf(Me._indoorUnit.Panel.Key) + 1
                Else
                    '選択なしの状態にする
                    Me._panelC1Combo.SelectedIndex = 0
                End If
            End If

            '主リモコンコンボの選択値を設定
            If Me._mainRmVarious Then
                ' An index of -1 selects no row at all and marks a varying value; index 0 is kept
                ' for an explicit "nothing selected" choice.
                Me._mainRmC1Combo.SelectedIndex = -1
            ElseIf Me._indoorUnit IsNot Nothing AndAlso Me._indoorUnit.MainRemoteController IsNot Nothing AndAlso Me._mainRmList.ContainsKey(Me._indoorUnit.MainRemoteController.Key) Then
                Dim list As New List(Of Integer)(Me._mainRmList.Keys)
                ' The same +1 offset as the panel combo is applied, because row 0 is the
                ' no-selection row.
                Me._mainRmC1Combo.SelectedIndex = list.IndexOf(Me._indoorUnit.MainRemoteController.Key) + 1
            Else
                '選択なしの状態にする
                Me._mainRmC1Combo.SelectedIndex = 0
            End If

            '主リモコンが選択可能な場合はオプション設定
            Me.RefreshMainRemoteOptionCombo()

            'サブリモコン設定
            Me.RefreshSubRemoteCombo()

            '主リモコンオプションコンボの選択値を設定
            If Me._mainRmOptionVarious Then
                Me._mainRmOptionC1Combo.SelectedIndex = -1
            ElseIf Me._indoorUnit IsNot Nothing AndAlso Me._indoorUnit.MainRmOption IsNot Nothing AndAlso Me._mainRmOptionList.ContainsKey(Me._indoorUnit.MainRmOption.Key) Then
                Dim list As New List(Of Integer)(Me._mainRmOptionList.Keys)
                ' When the main remote is a zone controller, the option index is the raw key
                ' position with no +1 offset; in every other case the +1 offset for the
                ' no-selection row is added.
                If Me._indoorUnit.MainRemoteController IsNot Nothing AndAlso Me._indoorUnit.MainRemoteController.IsZoneController Then
                    Me._mainRmOptionC1Combo.SelectedIndex = list.IndexOf(Me._indoorUnit.MainRmOption.Key)
                Else
                    Me._mainRmOptionC1Combo.SelectedIndex = list.IndexOf(Me._indoorUnit.MainRmOption.Key) + 1
                End If
            Else
                '選択なしの状態にする
                Me._mainRmOptionC1Combo.SelectedIndex = 0
            End If

            'サブリモコンコンボの選択値を設定
            If Me._subRmVarious Then
                Me._subRmC1Combo.SelectedIndex = -1
            ElseIf Me._indoorUnit IsNot Nothing AndAlso Me._indoorUnit.SubRemoteController IsNot Nothing AndAlso Me._subRmList.ContainsKey(Me._indoorUnit.SubRemoteController.Key) Then
                Dim list As New List(Of Integer)(Me._subRmList.Keys)
                ' The sub-remote selection uses the same -1 / 0 / position-plus-one scheme as the
                ' main remote combo.
                Me._subRmC1Combo.SelectedIndex = list.IndexOf(Me._indoorUnit.SubRemoteController.Key) + 1
            Else
                '選択なしの状態にする
                Me._subRmC1Combo.SelectedIndex = 0
            End If

            'サブリモコンオプションコンボコントロール制御
            Me.RefreshSubRemoteOptionCombo()

            'サブリモコンオプションコンボの選択値を設定
            If Me._subRmOptionVarious Then
                Me._subRmOptionC1Combo.SelectedIndex = -1
            ElseIf Me._indoorUnit IsNot Nothing AndAlso Me._indoorUnit.SubRmOption IsNot Nothing AndAlso Me._subRmOptionList.ContainsKey(Me._indoorUnit.SubRmOption.Key) Then
                Dim list As New List(Of Integer)(Me._subRmOptionList.Keys)
                ' For example, if the option key is the first key in _subRmOptionList, IndexOf
                ' returns 0 and the combo selects row 1.
                Me._subRmOptionC1Combo.SelectedIndex = list.IndexOf(Me._indoorUnit.SubRmOption.Key) + 1
            Else
                '選択なしの状態にする
                Me._subRmOptionC1Combo.SelectedIndex = 0
            End If

        End Sub

        ''' <summary>
        ''' ﾙｰﾑ名ﾘｽﾄを初期化します
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeRoomNameComboBox()
            'ﾘｽﾄをクリアする
            Me.roomNameComboBox.Items.Clear()

            ' The room list depends on the drawing mode: system diagrams list every room in the
            ' document, plan drawings list only rooms on the active floor, and any other mode
            ' leaves the list empty after the Clear above.
            Select Case Me._activeSystem.DrawingMode
                Case DrawingModeKeys.系統図
                    'ルーム情報を取得し、ルーム名称を入れる
                    If (Me._document.Rooms.Count) > 0 Then
                        For Each roomItem As Room In Me._document.Rooms
                            ' Room names are added as they are, so rooms that share a name show up
                            ' as repeated entries.
                            Me.roomNameComboBox.Items.Add(roomItem.RoomName)
                        Next
                    End If
                Case DrawingModeKeys.平面図
                    '現在平面図のみ状態表示にルームのコンボを表示するため
                    'ルーム情報を取得し、ルーム名称を入れる
                    If (Me._document.Rooms.Count) > 0 Then
                        For Each roomItem As Room In Me._document.Rooms
                            ' Every link in the chain is checked for Nothing, so a room that has
                            ' no floor, or a system that has no active floor, is skipped instead
                            ' of failing.
                            If Me._activeSystem IsNot Nothing AndAlso Me._activeSystem.ActiveFloor IsNot Nothing AndAlso roomItem.Floor IsNot Nothing AndAlso Me._activeSystem.ActiveFloor.Key = roomItem.Floor.Key Then
                                Me.roomNameComboBox.Items.Add(roomItem.RoomName)
                            End If
                        Next
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' リモコンコンボボックスを初期化します
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeRemoteControllerComboBox()

            ' The current selection is captured before the list is cleared so it can be restored
            ' by key after the list is rebuilt.
            Dim selectedItem As RemoteControllerItem = Me.remoteControllerComboBox.SelectedItem

            Me.remoteControllerComboBox.Items.Clear()

            ' Entries are visited in the order of the fixed remote controller table, and Keys(i)
            ' and Item(i) are read at the same index to pair each key with its data.
            For i As Integer = 0 To FixedDatas.OldRemoteControllers.Count - 1

                ' Every entry starts disabled; only the cases below can enable it, so keys that no
                ' case matches never appear in the list.
                Dim enabled As Boolean = False
                Select Case CType(FixedDatas.OldRemoteControllers.Keys(i), RemoteControllerKeys)
                    Case RemoteControllerKeys.None, RemoteControllerKeys.標準リモコン, RemoteControllerKeys.標準リモコン_子機
                        enabled = True
                    Case RemoteControllerKeys.システムリモコン
                        ' The system remote is never offered, and the dedicated wireless case
                        ' below adds nothing, so it is never offered either.
                        enabled = False
                    Case RemoteControllerKeys.ワイヤレスリモコン
                        ' Wireless is offered only when a division is selected and that division
                        ' allows wireless remotes; with no division it stays hidden.
                        If Me.divisionComboBox.SelectedItem IsNot Nothing Then
                            Dim division As FixedIndoorUnitDivision = DirectCast(Me.divisionComboBox.SelectedItem, FixedIndoorUnitDivision)
                            If division IsNot Nothing Then
                                enabled = division.AllowWirelessRemocon
                            End If
                        End If
                    Case RemoteControllerKeys.専用リモコン
                        '国内は、室内機部門の主リモコンキーが専用リモコンの場合
                        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            If Me.divisionComboBox.SelectedItem IsNot Nothing Then
                                Dim division As FixedIndoorUnitDivision = DirectCast(Me.divisionComboBox.SelectedItem, FixedIndoorUnitDivision)
                                If division IsNot Nothing AndAlso division.DefaultRemoteControllerKey = RemoteControllerKeys.専用リモコン Then
                                    ' When a domestic division's default is the dedicated remote,
                                    ' the remembered selection is replaced so that the dedicated
                                    ' entry becomes selected, whatever was selected before.
                                    selectedItem = New RemoteControllerItem(CType(FixedDatas.OldRemoteControllers.Keys(i), RemoteControllerKeys), FixedDatas.OldRemoteControllers.Item(i))
                                    enabled = True
                                End If
                            End If
                        End If
                    Case RemoteControllerKeys.専用ワイヤレスリモコン
                End Select

                If enabled Then
                    Dim item As New RemoteControllerItem(CType(FixedDatas.OldRemoteControllers.Keys(i), RemoteControllerKeys), FixedDatas.OldRemoteControllers.Item(i))
                    Me.remoteControllerComboBox.Items.Add(item)
                    ' A new item object is created on each rebuild, so the restore compares keys;
                    ' if the earlier choice is no longer offered, nothing is selected.
                    If selectedItem IsNot Nothing AndAlso item.Key = selectedItem.Key Then
                        Me.remoteControllerComboBox.SelectedItem = item
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' エコナビコンボボックスを初期化します
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeEcoNaviSensorComboBox()
            '以前の選択値
            Dim beforeItem As EcoNaviSensorItem = Nothing
            ' The previous sensor choice is kept so it can be reselected after the list is rebuilt
            ' for a new model.
            If Me._econaviComboBox.SelectedItem IsNot Nothing Then
                beforeItem = Me._econaviComboBox.SelectedItem
            End If

            Me._econaviComboBox.Items.Clear()

            Dim division As FixedIndoorUnit
            ' If no model is selected, the list stays empty and the group box keeps its current
            ' visibility.
            If Me.indoorUnitComboBox.SelectedItem IsNot Nothing Then
                '室内機を取得
                division = DirectCast(Me.indoorUnitComboBox.SelectedItem, FixedIndoorUnit)

                'エコナビが空白の場合はグループボックスを非表示
                If division.EcoNaviSendor = EcoNaviSensorKeys.空白 Then
                    ' A model whose sensor value is 空白 has no sensor option, so the whole group is
                    ' hidden and the list is left empty.
                    Me._econaviGroupBox.Visible = False
                Else
                    Me._econaviGroupBox.Visible = True

                    'プルダウンリストにエコナビなしを追加
                    Me._econaviComboBox.Items.Add(New EcoNaviSensorItem(EcoNaviSensorKeys.エコナビなし, EcoNaviSensorKeys.エコナビなし.ToString()))

                    'プルダウンリストに天井カセットの場合組込みを追加
                    If division.Division.CategoryKey = IndoorUnitCategoryKeys.天井カセット形４方向 Then
                        ' The 組込み entry is offered only for the four-way ceiling cassette
                        ' category.
                        Me._econaviComboBox.Items.Add(New EcoNaviSensorItem(EcoNaviSensorKeys.組込み, EcoNaviSensorKeys.組込み.ToString()))
                    End If

                    'プルダウンリストに壁設置を追加
                    If _indoorUnit IsNot Nothing AndAlso _indoorUnit.EcoNaviKey = EcoNaviSensorKeys.壁設置 Then
                        ' The 壁設置 entry is offered only when the unit being edited already uses
                        ' it, so it can still be shown but is not offered for new selection.
                        Me._econaviComboBox.Items.Add(New EcoNaviSensorItem(EcoNaviSensorKeys.壁設置, EcoNaviSensorKeys.壁設置.ToString()))
                    End If
                End If
            End If

            If beforeItem IsNot Nothing Then
                ' Contains uses the item type's equality against the newly created items; when the
                ' earlier choice is not found, the item whose Key is 0 is selected instead.
                If Not Me._econaviComboBox.Items.Contains(beforeItem) Then
                    For Each item As EcoNaviSensorItem In Me._econaviComboBox.Items
                        If item.Key = 0 Then
                            Me._econaviComboBox.SelectedItem = item
                            Exit For
                        End If
                    Next
                Else
                    Me._econaviComboBox.SelectedItem = beforeItem
                End If
            Else
                ' With no earlier choice, the item whose Key is 0 is selected by default; if the
                ' list is empty, nothing is selected.
                If Me._econaviComboBox.Items.Count > 0 Then
                    For Each item As EcoNaviSensorItem In Me._econaviComboBox.Items
                        If item.Key = 0 Then
                            Me._econaviComboBox.SelectedItem = item
                            Exit For
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' 部門コンボボックスを初期化します
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeDivisionComboBox()

            ' Divisions are rebuilt from the fixed table, keeping only those usable for the active
            ' system.
            Me.divisionComboBox.Items.Clear()

            '旧機種を一時的にリストへセットする
            Dim tmpKyusyuList As New List(Of FixedIndoorUnitDivision)

            For Each division As FixedIndoorUnitDivision In FixedDatas.IndoorUnitDivisons
                If division.Usable(Me._activeSystem) Then
                    Select Case Me._root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            Dim status As Boolean = False
                            ' In the domestic mode, an old GHP division is set aside when the
                            ' system has outdoor units and its outdoor division is not an old
                            ' product; it is then listed after all the other divisions.
                            If division.Type = EnergyTypes.GHP AndAlso Me._activeSystem.OutdoorUnits.Count > 0 AndAlso Not Me._activeSystem.OutdoorUnitDivision.IsOldProducts AndAlso division.IsOldGHP Then
                                status = True
                            End If

                            If status = True Then
                                tmpKyusyuList.Add(division)
                            Else
                                Me.divisionComboBox.Items.Add(division)
                            End If

                        ' The overseas mode adds every usable division with no old-model sorting;
                        ' any other mode adds none.
                        Case Root.ApplicationModeKeys.海外版
                            Me.divisionComboBox.Items.Add(division)
                    End Select
                End If
            Next

            If tmpKyusyuList.Count > 0 Then
                For Each div As FixedIndoorUnitDivision In tmpKyusyuList
                    Dim wkText As String = div.Text
                    ' The Text is changed on the shared object from FixedDatas, so the change
                    ' lasts across calls; the StartsWith check stops the prefix from being added
                    ' again each time the combo is rebuilt.
                    If Not wkText.StartsWith("旧機種 - ", StringComparison.Ordinal) Then
                        div.Text = "旧機種 - " & wkText
                    End If
                    Me.divisionComboBox.Items.Add(div)
                Next
            End If
        End Sub

        ''' <summary>
        ''' 室内機コンボボックスを初期化します
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeIndoorUnitComboBox()
            ' The capacity filter comes from the typical outdoor unit's LimitedCapacity, or from
            ' SetOutdoorUnit when that is 0; a result of 0 means no size filter.
            Dim capacity As Integer = 0
            If _activeSystem.OutdoorUnits.Count > 0 Then
                capacity = _activeSystem.OutdoorUnits.Typical.Master.LimitedCapacity
            End If
            If capacity = 0 AndAlso Me._activeSystem.SetOutdoorUnit IsNot Nothing Then
                capacity = Me._activeSystem.SetOutdoorUnit.LimitedCapacity
            End If

            Me.indoorUnitComboBox.Items.Clear()

            If Me.divisionComboBox.SelectedItem IsNot Nothing Then
                Dim division As FixedIndoorUnitDivision = DirectCast(Me.divisionComboBox.SelectedItem, FixedIndoorUnitDivision)
                For Each indoorUnit As FixedIndoorUnit In FixedDatas.IndoorUnits
                    ' A model is listed when its frequency key is 0 or matches the document cycle,
                    ' it belongs to the selected division, it is not hidden, and its UnitSize
                    ' equals the capacity (unless the capacity is 0). For example, with a capacity
                    ' of 56 only UnitSize 56 models pass.
                    If (indoorUnit.FrequencyKey = 0 Or indoorUnit.FrequencyKey = Me._root.ActiveDocument.Properties.Cycle) _
                            AndAlso indoorUnit.DivisionKey = division.Key _
                            AndAlso Not indoorUnit.HideFlg _
                            AndAlso (capacity = 0 Or indoorUnit.UnitSize = capacity) Then

                        Dim useFlg As Boolean = True
                        If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            ' In the overseas mode, a model is also dropped when its
                            ' UnSelectableOutdoorUnitDivisions contains the system's outdoor
                            ' division ID; this check applies only when the system has outdoor
                            ' units.
                            If Me._activeSystem.OutdoorUnits.Count > 0 AndAlso indoorUnit.UnSelectableOutdoorUnitDivisions IsNot Nothing AndAlso indoorUnit.UnSelectableOutdoorUnitDivisions.ContainsKey(Me._activeSystem.OutdoorUnitDivisionID) Then
                                useFlg = False
                            End If
                        End If

                        If useFlg Then
                            Me.indoorUnitComboBox.Items.Add(indoorUnit)

                            '相違する場合があるので元オブジェクトの方で比較する修正
                            If indoorUnit Is Me._indoorUnit.Master Then
                                Me.indoorUnitComboBox.SelectedItem = indoorUnit
                            End If
                        End If

                    End If
                Next

                ' If the unit's model is not among the filtered items, the first listed model is
                ' selected, so a division with any models always has a selection.
                If Me.indoorUnitComboBox.Items.Count > 0 And Me.indoorUnitComboBox.SelectedItem Is Nothing Then
                    Me.indoorUnitComboBox.SelectedItem = Me.indoorUnitComboBox.Items(0)
                End If
            End If

        End Sub

        ''' <summary>
        ''' 角度コントロールをセットする
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeAngleUpDown()
            ' In the system diagram mode the angle controls are hidden; every other drawing mode
            ' shows them.
            If Me._activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
                Me.angleGroupBox.Visible = False
            Else
                Me.angleGroupBox.Visible = True
            End If
        End Sub

        ''' <summary>
        ''' EL.コントロールをセットする
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeElevention()
            ' The elevation group follows the same rule as the angle: hidden in the system diagram
            ' mode, shown otherwise.
            If Me._activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
                Me.elevationGroupBox.Visible = False
            Else
                Me.elevationGroupBox.Visible = True
            End If
        End Sub

        ''' <summary>
        ''' 中間スイッチチェックボックスを初期化する
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitRelayBoardCheckBox()
            ' In the overseas mode the relay board box is unchecked before it is hidden, so a
            ' hidden control cannot carry a checked value.
            If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                Me.relayBoardCheckBox.Checked = False
                Me.relayBoardCheckBox.Visible = False
            Else
                Me.relayBoardCheckBox.Visible = True
            End If
        End Sub

        ''' <summary>
        ''' コントロールパネルｺﾝﾎﾞの初期化処理
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitPanelCombo()

            'C1コンボの設定
            If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                ' The panel combo is styled only in the overseas mode, the only mode that
                ' SetIndoorUnitSetting fills it in; otherwise its label and combo are hidden.
                Dim comboFont As New Font(Me._root.RootRunArgs.InformationFontName, 8.0!, FontStyle.Regular)
                With Me._panelC1Combo
                    'Splitの設定
                    .Splits(0).DisplayColumns(0).Width = Me.rmModelWidth
                    ' Column 0 and column 1 take the shared model and description widths; column 2
                    ' is hidden further down.
                    .Splits(0).DisplayColumns(1).Width = Me.rmDescriptionWidth
                    'エラリプシス表示を設定
                    .Splits(0).DisplayColumns(0).Style.Trimming = StringTrimming.EllipsisCharacter
                    .Splits(0).DisplayColumns(1).Style.Trimming = StringTrimming.EllipsisCharacter
                    .Splits(0).DisplayColumns(0).Style.Font = comboFont
                    .Splits(0).DisplayColumns(1).Style.Font = comboFont
                    '表示状態を設定
                    .Splits(0).DisplayColumns(0).DataColumn.Caption = Me._root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 185)
                    ' Both captions come from the dialog's text resources, so the headers follow
                    ' the application's text manager.
                    .Splits(0).DisplayColumns(1).DataColumn.Caption = Me._root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 186)
                    'スタイルの設定
                    For Each listStyle As Style In Me._panelC1Combo.Styles
                        ' The same font is also applied to every named style of the combo, so
                        ' dropdown rows match the column cells.
                        listStyle.Font = comboFont
                    Next
                    '番号を非表示に設定する
                    .Splits(0).DisplayColumns(2).Visible = False

                    'ツールチップ設定
                    .CellTips = CellTipEnum.Floating

                    'Hold保全
                    .HoldFields()
                End With

            Else
                'パネルコンボの非表示
                Me.PanelLabel.Visible = False
                ' Both the label and the combo are hidden together, so no empty caption is left
                ' showing.
                Me._panelC1Combo.Visible = False
            End If
        End Sub

        ''' <summary>
        '''  主リモコンコンボの初期化処理
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitMainRmCombo()
            ' This is the same column setup as the panel combo, but it is applied in every
            ' application mode because the main remote combo is always used.
            Dim comboFont As New Font(Me._root.RootRunArgs.InformationFontName, 8.0!, FontStyle.Regular)
            With Me._mainRmC1Combo
                'Splitの設定
                .Splits(0).DisplayColumns(0).Width = Me.rmModelWidth
                ' The widths are shared fields, so all the remote controller combos line up with
                ' the same column sizes.
                .Splits(0).DisplayColumns(1).Width = Me.rmDescriptionWidth
                'エラリプシス表示を設定
                .Splits(0).DisplayColumns(0).Style.Trimming = StringTrimming.EllipsisCharacter
                .Splits(0).DisplayColumns(1).Style.Trimming = StringTrimming.EllipsisCharacter
                .Splits(0).DisplayColumns(0).Style.Font = comboFont
                .Splits(0).DisplayColumns(1).Style.Font = comboFont
                '表示状態を設定
                .Splits(0).DisplayColumns(0).DataColumn.Caption = Me._root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 185)
                ' These are the same two resource texts as the panel combo, so every remote
                ' controller combo has identical headers.
                .Splits(0).DisplayColumns(1).DataColumn.Caption = Me._root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 186)
                'スタイルの設定
                For Each listStyle As Style In Me._mainRmC1Combo.Styles
                    ' The combo's styles get the font as well, so rows in the dropdown use the
                    ' same face and size as the cells.
                    listStyle.Font = comboFont
                Next
                '番号を非表示に設定する
                .Splits(0).DisplayColumns(2).Visible = False

                'ツールチップ設定
                .CellTips = CellTipEnum.Floating

                'Hold保全
                .HoldFields()
            End With
        End Sub

        ''' <summary>
        ''' 主リモコンオプションコンボボックスの初期化処理
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitMainRmOptionCombo()
            'C1コンボの設定
            Dim comboFont As New Font(Me._root.RootRunArgs.InformationFontName, 8.0!, FontStyle.Regular)
            ' The main remote option combo gets the same column layout, captions, font and hidden
            ' third column as the main remote combo.
            With Me._mainRmOptionC1Combo
                'Splitの設定
                .Splits(0).DisplayColumns(0).Width = Me.rmModelWidth
                ' The widths match the other remote controller combos.
                .Splits(0).DisplayColumns(1).Width = Me.rmDescriptionWidth
                'エラリプシス表示を設定
                .Splits(0).DisplayColumns(0).Style.Trimming = StringTrimming.EllipsisCharacter
                .Splits(0).DisplayColumns(1).Style.Trimming = StringTrimming.EllipsisCharacter
                .Splits(0).DisplayColumns(0).Style.Font = comboFont
                .Splits(0).DisplayColumns(1).Style.Font = comboFont
                '表示状態を設定
                .Splits(0).DisplayColumns(0).DataColumn.Caption = Me._root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 185)
                ' The headers come from the same resources as the other remote controller combos.
                .Splits(0).DisplayColumns(1).DataColumn.Caption = Me._root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 186)
                'スタイルの設定
                For Each listStyle As Style In Me._mainRmOptionC1Combo.Styles
                    ' The font is applied to each style, as in the other combos.
                    listStyle.Font = comboFont
                Next
                '番号を非表示に設定する
                .Splits(0).DisplayColumns(2).Visible = False

                'ツールチップ設定
                .CellTips = CellTipEnum.Floating

                'Hold保全
                .HoldFields()
            End With

        End Sub

        ''' <summary>
        ''' サブリモコンコンボボックスの初期化処理
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitSubRmCombo()

            'C1コンボの設定
            Dim comboFont As New Font(Me._root.RootRunArgs.InformationFontName, 8.0!, FontStyle.Regular)
            ' The sub-remote combo is set up in the same way, so its column positions match the
            ' main remote combo.
            With Me._subRmC1Combo
                'Splitの設定
                .Splits(0).DisplayColumns(0).Width = Me.rmModelWidth
                ' The widths are the shared model and description widths.
                .Splits(0).DisplayColumns(1).Width = Me.rmDescriptionWidth
                'エラリプシス表示を設定
                .Splits(0).DisplayColumns(0).Style.Trimming = StringTrimming.EllipsisCharacter
                .Splits(0).DisplayColumns(1).Style.Trimming = StringTrimming.EllipsisCharacter
                .Splits(0).DisplayColumns(0).Style.Font = comboFont
                .Splits(0).DisplayColumns(1).Style.Font = comboFont
                '表示状態を設定
                .Splits(0).DisplayColumns(0).DataColumn.Caption = Me._root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 185)
                ' The headers are the shared model and description captions.
                .Splits(0).DisplayColumns(1).DataColumn.Caption = Me._root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 186)
                'スタイルの設定
                For Each listStyle As Style In Me._subRmC1Combo.Styles
                    ' The font is applied to each style, as in the other combos.
                    listStyle.Font = comboFont
                Next
                '番号を非表示に設定する
                .Splits(0).DisplayColumns(2).Visible = False

                'ツールチップ設定
                .CellTips = CellTipEnum.Floating

                'Hold保全
                .HoldFields()
            End With

        End Sub

        ''' <summary>
        ''' サブリモコンオプションコンボボックスの初期化処理
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitSubRmOptionCombo()
            'C1コンボの設定
            Dim comboFont As New Font(Me._root.RootRunArgs.InformationFontName, 8.0!, FontStyle.Regular)
            ' The sub-remote option combo receives the same layout as the other four C1 combos.
            With Me._subRmOptionC1Combo
                'Splitの設定
                .Splits(0).DisplayColumns(0).Width = Me.rmModelWidth
                ' The widths are the shared model and description widths.
                .Splits(0).DisplayColumns(1).Width = Me.rmDescriptionWidth
                'エラリプシス表示を設定
                .Splits(0).DisplayColumns(0).Style.Trimming = StringTrimming.EllipsisCharacter
                .Splits(0).DisplayColumns(1).Style.Trimming = StringTrimming.EllipsisCharacter
                .Splits(0).DisplayColumns(0).Style.Font = comboFont
                .Splits(0).DisplayColumns(1).Style.Font = comboFont
                '表示状態を設定
                .Splits(0).DisplayColumns(0).DataColumn.Caption = Me._root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 185)
                ' The headers are the shared model and description captions.
                .Splits(0).DisplayColumns(1).DataColumn.Caption = Me._root.TextManager.GetText(TextResourceKeys.画面_室内機設定, 186)
                'スタイルの設定
                For Each listStyle As Style In Me._subRmOptionC1Combo.Styles
                    ' The font is applied to each style, as in the other combos.
                    listStyle.Font = comboFont
                Next
                '番号を非表示に設定する
                .Splits(0).DisplayColumns(2).Visible = False

                'ツールチップ設定
                .CellTips = CellTipEnum.Floating

                'Hold保全
                .HoldFields()
            End With

        End Sub

        ''' <summary>
        ''' 各コンボボックスリスト初期化処理
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub InitializeConboLists()
            ' These five empty dictionaries are the key sources that SetIndoorUnitSetting uses to
            ' turn a stored controller key into a combo index. They must exist before those
            ' lookups run, or the ContainsKey calls fail on Nothing.
            Me._panelList = New Dictionary(Of Integer, FixedRemoteController)
            Me._mainRmList = New Dictionary(Of Integer, FixedRemoteController)
            Me._subRmList = New Dictionary(Of Integer, FixedRemoteController)
            Me._mainRmOptionList = New Dictionary(Of Integer, FixedRemoteController)
            ' Each call replaces the dictionaries with new empty ones, so any earlier contents are
            ' dropped, not merged.
            Me._subRmOptionList = New Dictionary(Of Integer, FixedRemoteController)
        End Sub

#End Region

    End Class

End Namespace

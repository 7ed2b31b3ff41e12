' Imports and event handlers that keep the main window's menus, toolbar, status bar, popups and
' tube lists in step with the drawing wrapper, the active tubing system and the root object.
' _root_ActiveSystemChanged is the central entry point. It stores the new system in _activeSystem
' and _sdoActivePage, switches the wrapper to the right page and action mode, then sets refresh
' flags and calls AfterEditProcedure. The other handlers read those two fields and return early
' while no system is active. ResultChanged redraws the length check pictures and then rebuilds the
' tube, joint and renewal lists through UpdateTubeInfo.
Imports Belnedex.CadDrawing
Imports Belnedex.DrawingObjects
Imports Belnedex.Utilities
Imports System.Drawing
Imports Talvato.CalculationObjects
Imports Belnedex.BaseCollections
Imports Lorvolin.DocumentObjects
Imports PpgGlobalModule

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

#Region "変数宣言"

    '能力エラーの中身を確認したい　①
    'コンテキストメニュー

#End Region

#Region "図面オブジェクト作成"

    ''' <summary>
    ''' Does nothing while no page is active. Otherwise it clears the selection, so shapes picked
    ''' under the old mode do not stay selected in the new one.
    ''' </summary>
    Private Sub _sdoWrapper_InputModeChanged(ByVal newMode As InputModeTypes)
        If _sdoActivePage Is Nothing Then Exit Sub

        _sdoActivePage.Selection.Clear()

        ' Modes not listed here leave the line and tool texts as they were; only the check marks
        ' below change.
        Select Case newMode
            Case InputModeTypes.冷媒配管, InputModeTypes.冷媒配管_フリー
                editInputLineMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.メニュー_編集, 2)
                editInputLineMenuItem.Image = If(newMode = InputModeTypes.冷媒配管, My.Resources.Input_Tube, My.Resources.Input_Tube_Free)
                toolAutoTubingMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.メニュー_ツール, 1)
                toolAutoTubingToolButton.ToolTipText = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Toolbar, 17)
                toolClearMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.メニュー_ツール, 2)
                toolClearToolButton.ToolTipText = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Toolbar, 20)

            Case InputModeTypes.操作配線
                editInputLineMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.メニュー_編集, 3)
                editInputLineMenuItem.Image = My.Resources.Input_ControlWire
                toolAutoTubingMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.メニュー_ツール, 6)
                toolAutoTubingToolButton.ToolTipText = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Toolbar, 18)
                toolClearMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.メニュー_ツール, 9)
                toolClearToolButton.ToolTipText = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Toolbar, 21)

            Case InputModeTypes.電源配線
                editInputLineMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.メニュー_編集, 4)
                editInputLineMenuItem.Image = My.Resources.Input_PowerSupplyWire
                toolAutoTubingMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.メニュー_ツール, 7)
                toolAutoTubingToolButton.ToolTipText = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Toolbar, 19)
                toolClearMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.メニュー_ツール, 10)
                toolClearToolButton.ToolTipText = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Toolbar, 22)

        End Select

        ' The popup item copies the edit item's text and image only after the Select Case has set
        ' them, so both menus always show the same label and icon.
        InitInputModeMenuAndToolStrip(newMode)

        popupInputLineMenuItem.Text = editInputLineMenuItem.Text
        popupInputLineMenuItem.Image = editInputLineMenuItem.Image
    End Sub

    ''' <summary>
    ''' Each view item is paired with its tool button so the two always show the same check state.
    ''' Both 冷媒配管 and 冷媒配管_フリー check the same refrigerant pair, so at most one pair is checked for
    ''' any mode.
    ''' </summary>
    Private Sub InitInputModeMenuAndToolStrip(ByVal inputMode As InputModeTypes)
        viewRefrigerantTubingMenuItem.Checked = (inputMode = InputModeTypes.冷媒配管 OrElse inputMode = InputModeTypes.冷媒配管_フリー)
        viewRefrigerantTubingToolButton.Checked = (inputMode = InputModeTypes.冷媒配管 OrElse inputMode = InputModeTypes.冷媒配管_フリー)

        viewControlWiringMenuItem.Checked = (inputMode = InputModeTypes.操作配線)
        viewControlWiringToolButton.Checked = (inputMode = InputModeTypes.操作配線)

        viewPowerSupplyMenuItem.Checked = (inputMode = InputModeTypes.電源配線)
        viewPowerSupplyWiringToolButton.Checked = (inputMode = InputModeTypes.電源配線)
    End Sub


    ''' <summary>
    ''' Opens the edit popup at the pointer on the active page's window for whatever button raised
    ''' the event. _sdoActivePage must already be set.
    ''' </summary>
    Private Sub _sdoWrapper_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        popupEditMenuStrip.Show(_sdoActivePage.Window, e.Location.X, e.Location.Y)

    End Sub

    '能力エラーの中身を確認したい　②
    Private Sub _sdoWSrapper_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal obj As Object)

        ' Only indoor units react. The unit is stored in the menu's Tag so the menu's item
        ' handlers can find which unit was clicked.
        If TypeOf (obj) Is IndoorUnit Then
            Dim item = CType(obj, IndoorUnit)
            CapacityErrorContextMenuStrip.Tag = item

            _capacityErrorContext = CapacityErrorContextMenuStrip

            Dim errorText = ""
            ' Checks run in order (rated cooling, sensible cooling, heating) and only the first
            ' exceeded one is reported. The document's Cycle picks the 50 Hz or 60 Hz catalogue
            ' value. Example: with Hz50, Cool50Hz 5.6 and RequirementRated 6.0, the text is
            ' message 25 followed by message 40 formatted with "5.60" then "6.00".
            If item.RequirementRated > Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, item.Master.Cool50Hz, item.Master.Cool60Hz)) Then
                errorText = _root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 25) + _
                            String.Format(_root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 40), _
                                          If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, item.Master.Cool50Hz, item.Master.Cool60Hz).ToString("0.00"), _
                                          item.RequirementRated.ToString("0.00"))
            ElseIf item.RequirementSensible > Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, item.Master.Cool50Hz_SH, item.Master.Cool60Hz_SH)) Then
                errorText = _root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 26) + _
                            String.Format(_root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 40), _
                                          If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, item.Master.Cool50Hz_SH, item.Master.Cool60Hz_SH).ToString("0.00"), _
                                          item.RequirementSensible.ToString("0.00"))
            ElseIf item.RequirementHeating > Convert.ToDouble(If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, item.Master.Hot50Hz, item.Master.Hot60Hz)) Then
                errorText = _root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 27) + _
                             String.Format(_root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, 40), _
                                           If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, item.Master.Hot50Hz, item.Master.Hot60Hz).ToString("0.00"), _
                                           item.RequirementHeating.ToString("0.00"))
            End If

            ' When no requirement exceeds its capacity, errorText stays empty and the menu is
            ' still shown with a blank item.
            SensibleCapacityOfIndoorUnit0kWIsLessThanRequired1kWToolStripMenuItem.Text = errorText
            CapacityErrorContextMenuStrip.Show(_sdoActivePage.Window, e.Location.X, e.Location.Y)

        End If

    End Sub

    ''' <summary>
    ''' Status messages are ignored while no system is active or the system is read-only. The
    ''' message must not be Nothing, because its Length is read. An empty string clears both the
    ''' text and the information icon.
    ''' </summary>
    Private Sub _sdoWrapper_RefreshStatusMessage(ByVal message As String)
        If _activeSystem Is Nothing Then Exit Sub
        If _activeSystem.IsReadOnly = True Then Exit Sub

        With messageStatusLabel
            .Text = message
            If message.Length = 0 Then
                .Image = Nothing
            Else
                .Image = My.Resources.icon_information
            End If
        End With
    End Sub

    Private Sub _sdoWrapper_RefreshToolBox()
        RefreshComponentTreeView()
    End Sub

    Private Sub _sdoWrapper_ShapeSelected(ByVal sender As Object, ByVal e As System.EventArgs)
        RefreshEditMenuEnabled()
    End Sub

    ''' <summary>
    ''' The auto-expansion flag is reset on every zoom change, so it only affects the zoom that
    ''' follows directly after it is set.
    ''' </summary>
    Private Sub _sdoWrapper_ZoomChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If _autoAreaExpansionFlag Then

        End If
        _autoAreaExpansionFlag = False
    End Sub

    ''' <summary>
    ''' Passes the wrapper's request to the active system; the system's ResultChanged event then
    ''' brings control back to _activeSystem_ResultChanged below.
    ''' </summary>
    Private Sub _sdoWrapper_RefreshResult()
        If _activeSystem Is Nothing Then Exit Sub
        _activeSystem.RefreshResult()
    End Sub

    Private Sub _activeSystem_ErrorListChanged() Handles _activeSystem.ErrorListChanged
        ReloadErrorList()
    End Sub

    Private Sub _activeSystem_ResultChanged() Handles _activeSystem.ResultChanged
        tubingLengthCheckPictureBox.Refresh()

        Select Case _root.ApplicationMode

            Case Root.ApplicationModeKeys.国内
                tubingLengthCheckPictureBox2.Refresh()
                ' The picture's paint re-lays out the lists only when its height changes; a system of
                ' another operation mode (renewal or not) must still get its own list.
                RefreshTubingSizeListViewPosition()

            ' The picture's height follows the last drawn Y position plus a 6 pixel margin, e.g.
            ' _lastCurrentY 123.4 gives 129. The lists are then moved below it.
            Case Root.ApplicationModeKeys.海外版
                tubingLengthCheckPictureBox.Height = CInt(Math.Round(_lastCurrentY) + 6)
                RefreshTubingSizeListViewPosition()
        End Select

        ' Runs in both modes after the pictures and list positions are updated. The second tube
        ' tab is refreshed only in 国内 mode.
        UpdateTubeInfo()
        UpdateJointList()
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then '２：国内のみ
            RefreshVisibleTubeInfoTabpage2()
        End If

    End Sub

    ''' <summary>
    ''' The renewal picture is closed before the fields change so it does not stay attached to the
    ''' previous system.
    ''' </summary>
    Private Sub _root_ActiveSystemChanged(ByVal activeSystem As Lorvolin.DocumentObjects.TubingSystem) Handles _root.ActiveSystemChanged
        _sdoWrapper.CloseRenewalPictureBox()

        _activeSystem = activeSystem
        _sdoWrapper.ActiveSystem = _activeSystem
        ' _sdoActivePage is taken from the system before the page switch below. The redraw block
        ' at the end depends on it, while the final Draw depends on the wrapper's page.
        _sdoActivePage = _activeSystem.GetActivePage

        ' Refrigerant input is always available. Control and power wiring are enabled only for the
        ' 系統図 drawing mode.
        viewRefrigerantTubingToolButton.Enabled = True
        viewRefrigerantTubingMenuItem.Enabled = viewRefrigerantTubingToolButton.Enabled
        viewControlWiringToolButton.Enabled = _activeSystem.DrawingMode = DrawingModeKeys.系統図
        viewControlWiringMenuItem.Enabled = viewControlWiringToolButton.Enabled
        viewPowerSupplyWiringToolButton.Enabled = _activeSystem.DrawingMode = DrawingModeKeys.系統図
        viewPowerSupplyMenuItem.Enabled = viewPowerSupplyWiringToolButton.Enabled

        SelectSdoWrapper(_activeSystem.DrawingMode, False)

        If _activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
            _sdoWrapper.ActivePage = _activeSystem.SdoPage
            _sdoWrapper.ActivePage.Activate()

            If Not _sdoWrapper.ActivePage Is Nothing Then
                ' Refrigerant input in 冷媒配管 mode needs right-angle polylines and wiring needs free
                ' polylines, so a page left in the other action mode by the previous system is
                ' switched to match.
                If _sdoWrapper.ActivePage.ActionMode = Belnedex.DrawingObjects.SdoActionModes.ポリライン AndAlso _sdoWrapper.InputMode = PpgGlobalModule.InputModeTypes.冷媒配管 Then
                    _sdoWrapper.ActivePage.ActionMode = Belnedex.DrawingObjects.SdoActionModes.直角ポリライン
                ElseIf _sdoWrapper.ActivePage.ActionMode = Belnedex.DrawingObjects.SdoActionModes.直角ポリライン AndAlso _
                        (_sdoWrapper.InputMode = PpgGlobalModule.InputModeTypes.操作配線 OrElse _sdoWrapper.InputMode = PpgGlobalModule.InputModeTypes.電源配線) Then
                    _sdoWrapper.ActivePage.ActionMode = Belnedex.DrawingObjects.SdoActionModes.ポリライン
                End If
            End If

        Else
            ' Drawing modes other than 系統図 have no wiring input. The refrigerant view is forced on
            ' and input becomes 冷媒配管_フリー. With no floors there is no page to show.
            viewRefrigerantTubingMenuItem.PerformClick()
            _sdoWrapper.InputMode = InputModeTypes.冷媒配管_フリー

            If _activeSystem.FloorList.Count > 0 Then
                _sdoWrapper.ActivePage = _activeSystem.GetFirstFloor.Page
                _sdoWrapper.ActivePage.Activate()
            Else
                _sdoWrapper.ActivePage = Nothing
            End If

        End If

        '再描画処理
        If Not _sdoActivePage Is Nothing Then
            ' The refresh flags must be set before AfterEditProcedure, which runs the post-edit
            ' refresh. Size-up is not refreshed on a plain system switch.
            RefreshComponentTreeView()
            _sdoWrapper.SetRefreshFlg_ErrorList(True)
            _sdoWrapper.SetRefreshFlg_Result(True)
            _sdoWrapper.SetRefreshFlg_Accessories(True)
            _sdoWrapper.SetRefreshFlg_SizeUp(False)
            _sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)

            ' Each layer's Key is cast to ReservedLayerKeys, so every layer on the page needs a
            ' key within that enum for its status to map correctly.
            For Each layer As SdoLayer In _sdoActivePage.Layers
                _sdoWrapper.SetlayerStatus(CType(layer.Key, PpgGlobalModule.ReservedLayerKeys), layer)
            Next
        End If

        If Not _sdoWrapper.ActivePage Is Nothing Then
            '描画
            _sdoWrapper.ActivePage.Draw()
        End If
    End Sub

#End Region

    Public ReadOnly Property SdoWrapper() As PPGDSSdoWrapper
        Get
            Return _sdoWrapper
        End Get
    End Property

    ''' <summary>
    ''' Handlers in this class read the field directly; this setter lets outside code replace the
    ''' page without raising ActiveSystemChanged.
    ''' </summary>
    Public Property SdoActivePage() As SdoPage
        Get
            Return _sdoActivePage
        End Get
        Set(ByVal value As SdoPage)
            _sdoActivePage = value
        End Set
    End Property

    ''' <summary>
    ''' With a document the title is its text, the read-only note when the file is read-only, then "
    ''' - " and the product name. Without one, only the product name is shown and the placeholder
    ''' panel fills the client area instead of the split container.
    ''' </summary>
    Protected Sub RefreshTitle()
        Dim title As String = ""
        If _documents.ActiveItem IsNot Nothing Then
            Icon = My.Resources.DocumentIcon
            title = _documents.ActiveItem.Text
            If _documents.ActiveItem.FileReadOnly Then
                title = title & " " & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 20)
            End If
            title = title & " - " & Application.ProductName
            mainSplitContainer.Visible = True
            nonActiveDocumentPanel.Visible = False
        Else
            title = Application.ProductName
            nonActiveDocumentPanel.Dock = DockStyle.Fill
            nonActiveDocumentPanel.Visible = True
            mainSplitContainer.Visible = False
        End If
        RefreshClientAreaState()
        Text = title
    End Sub

    ''' <summary>
    ''' Orders are 1-based and follow the current tab order. Each tab's Tag must hold the key of its
    ''' system in TubingSystems.
    ''' </summary>
    Public Sub RefreshSystemOrder()
        Dim order As Integer = 0
        For Each page As TabPage In systemC1DockingTab.TabPages
            order += 1
            _root.ActiveDocument.TubingSystems(CInt(page.Tag)).Order = order
        Next
    End Sub

    Public Sub UpdateTubeInfo()
        ' The three paths are exclusive; each one that applies exits before the next.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _activeSystem IsNot Nothing AndAlso _activeSystem.IsUXEquipment1600 Then
            Eq1600UpdateTubeInfo()
            Exit Sub
        End If

        If _activeSystem IsNot Nothing AndAlso _activeSystem.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
            RenewalListView.BeginUpdate()
            RenewalListView.Items.Clear()

            ' Sizes are held as "0.00" text because renewal liquid pipes are matched by string. A
            ' pipe whose text differs from these seven forms matches no row and its length is not
            ' counted.
            Dim pipeSizes As String() = {(6.35D).ToString("0.00"), (9.52D).ToString("0.00"), (12.7D).ToString("0.00"), (15.88D).ToString("0.00"), (19.05D).ToString("0.00"), (22.22D).ToString("0.00"), (25.4D).ToString("0.00")}
            Dim addCharges As Decimal() = {_activeSystem.GetAddChargeValue(6.35D), _activeSystem.GetAddChargeValue(9.52D), _activeSystem.GetAddChargeValue(12.7D), _activeSystem.GetAddChargeValue(15.88D), _activeSystem.GetAddChargeValue(19.05D), _activeSystem.GetAddChargeValue(22.22D), _activeSystem.GetAddChargeValue(25.4D)}
            Dim lengths(6) As Double

            For Each tubeItem As Lorvolin.DocumentObjects.Tube In _activeSystem.Tubes
                ' Tubes count only if they have a length and both renewal pipe texts are set. Each
                ' length is rounded to 0.1 before summing. Example: 3.14 and 2.25 on "9.52" give
                ' 3.1 + 2.3 = 5.4 in row 1.
                If tubeItem.Length > 0 AndAlso tubeItem.RenewalLiquidPipe.Length > 0 AndAlso tubeItem.RenewalGazPipe.Length > 0 Then
                    For i As Integer = 0 To pipeSizes.Length - 1
                        If tubeItem.RenewalLiquidPipe = pipeSizes(i) Then
                            lengths(i) += Math.Round(tubeItem.Length, 1, MidpointRounding.AwayFromZero)
                            Exit For
                        End If
                    Next
                End If
            Next

            Dim items(6) As ListViewItem
            For index As Integer = 0 To 6
                items(index) = New ListViewItem("-")
                items(index).SubItems.Add(pipeSizes(index))
                ' Rows with no length still show the per-metre charge but leave the length and
                ' total blank. Otherwise total = charge × rounded length, e.g. 0.060 × 5.4 =
                ' 0.324.
                If lengths(index) = 0 Then
                    items(index).SubItems.Add("")
                    items(index).SubItems.Add(addCharges(index).ToString("0.000"))
                    items(index).SubItems.Add("")
                Else
                    Dim roundedLength As Double = Math.Round(lengths(index), 1, MidpointRounding.AwayFromZero)
                    items(index).SubItems.Add(roundedLength.ToString("0.0"))
                    items(index).SubItems.Add(addCharges(index).ToString("0.000"))
                    Dim chargeAmount As Double = Convert.ToDouble(addCharges(index)) * roundedLength
                    items(index).SubItems.Add(chargeAmount.ToString("0.000"))
                End If
                RenewalListView.Items.Add(items(index))
            Next

            RenewalListView.EndUpdate()
            Exit Sub
        End If

        With tubeListView
            .BeginUpdate()
            .Items.Clear()

            If _activeSystem IsNot Nothing Then
                ' A fresh list manager is built with only the active system, so the tube totals
                ' cover that system alone.
                Dim listManager As UnitListManager = _root.ObjectCreator.CreateUnitListManager(_root)
                listManager.TubingSystems.Add(_activeSystem.Key, _activeSystem)
                listManager.UpdateUnitList()

                Dim balanceItem As ListViewItem = _sdoWrapper.GetBalanceTubeLength(_activeSystem)
                ' With a balance row, column 4 shows its header at width 46. Without one, columns
                ' 4 and 5 swap display order and column 4 is hidden at width 0. Each tube row
                ' leaves column 4 empty either way.
                If balanceItem IsNot Nothing Then
                    tubeListView.Columns(4).DisplayIndex = 4
                    tubeListView.Columns(5).DisplayIndex = 5
                    tubeListView.Columns(4).Text = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 149)
                    tubeListView.Columns(4).Width = 46
                    .Items.Add(balanceItem)
                Else
                    tubeListView.Columns(4).DisplayIndex = 5
                    tubeListView.Columns(5).DisplayIndex = 4
                    tubeListView.Columns(4).Text = ""
                    tubeListView.Columns(4).Width = 0
                End If

                For Each pair As KeyValuePair(Of Integer, UnitListItem) In listManager.TubeList
                    Dim fixedTube As Lorvolin.FixedDataObjects.FixedTube = CType(pair.Value.LinkObject, Lorvolin.FixedDataObjects.FixedTube)
                    Dim listItem As New ListViewItem(fixedTube.Text)
                    listItem.SubItems.Add(fixedTube.GasPipeSize.ToString("0.00"))
                    ' The discharge size is filled only for 3-way tubes. Lengths are read for the
                    ' active system's key and shown to one decimal.
                    If fixedTube.TubeType = PpgGlobalModule.TubeTypes._3Way Then
                        listItem.SubItems.Add(fixedTube.DischargePipeSize.ToString("0.00"))
                    Else
                        listItem.SubItems.Add("")
                    End If
                    listItem.SubItems.Add(fixedTube.LiquidPipeSize.ToString("0.00"))
                    listItem.SubItems.Add("")
                    listItem.SubItems.Add(pair.Value.Length(_activeSystem.Key).ToString("0.0"))
                    .Items.Add(listItem)
                Next
            End If

            .EndUpdate()
        End With
    End Sub

End Class

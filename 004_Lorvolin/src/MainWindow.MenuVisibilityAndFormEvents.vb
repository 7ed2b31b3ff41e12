' Keeps the main form's menus, toolbar buttons, status line and page layers in step with the open
' document, and handles the form's load, activation, drag-and-drop and close events.
' RefreshMenuItems derives each enabled, visible and checked state from _documents.ActiveItem,
' _activeSystem, _root's mode flags and the active document's display properties. It also applies
' those properties to the layers of every tubing system, redraws the active page, and ends by
' calling RefreshEditMenuEnabled. RefreshToolButtons copies state from menu items onto the toolbar
' buttons whose Tag points at them, so it picks up whatever the menu refresh last set. Load
' restores size and position and loads fixed data, and the first Activated (or Shown, when
' Activated has not yet run) does the one-time startup guarded by _initializeActivated.
' FormClosing can veto the close, while FormClosed saves layout and tears objects down.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

#Region "    各メニューアイテム(が属する基本リスト)の表示・非表示の実装"
    ''' <summary>
    ''' 各メニューアイテム(が属する基本リスト)の表示・非表示を制御する。
    ''' </summary>
    Protected Sub RefreshMenuItems()

        ' boolOn drives most of the method: with no active item in _documents, every
        ' document-dependent command below is disabled or hidden.
        Dim boolOn As Boolean = (_documents.ActiveItem IsNot Nothing) ' ドキュメントがアクティブかどうか

        ' New, open, exit and the tool menu itself stay available even with no document, so the
        ' user can always start or open one.
        fileNewMenuItem.Enabled = True
        fileOpenMenuItem.Enabled = True
        fileCloseMenuItem.Enabled = boolOn
        fileSaveMenuItem.Enabled = boolOn
        fileSaveAsMenuItem.Enabled = boolOn
        filePrintMenuItem.Enabled = boolOn
        fileExportMenuItem.Enabled = boolOn
        fileImportMenuItem.Enabled = boolOn
        filePropertyMenuItem.Enabled = boolOn

        ' ***機能廃止 2012/10/24
        fileImportTextFileMenuItem.Enabled = False

        fileExitMenuItem.Enabled = True

        ' Each toolbar button copies its menu item's Enabled, so these lines must stay after the
        ' menu item assignments above.
        fileSaveToolButton.Enabled = fileSaveMenuItem.Enabled
        filePrintToolButton.Enabled = filePrintMenuItem.Enabled

        ' The edit and view menus are hidden rather than greyed out when no document is open.
        editMenuItem.Visible = boolOn
        viewMenuItem.Visible = boolOn
        toolMenuItem.Enabled = True
        toolErrorCheckMenuItem.Enabled = boolOn
        toolLinkSystemListMenuItem.Enabled = boolOn
        toolOptionMenuItem.Enabled = True

        ' The zoom-ratio combo box, its label and its separator are toggled together, so no
        ' separator is left standing on its own.
        _captureModeTextZoomRatioToolStripComboBox.Visible = boolOn
        _captureModeTextZoomRatioToolStripLabel.Visible = boolOn
        _captureModeTextZoomRatioToolStripSeparator.Visible = boolOn


        fileExportDXFFileMenuItem.Enabled = boolOn
        viewRefrigerantTubingToolButton.Visible = boolOn
        viewControlWiringToolButton.Visible = boolOn


        ' When PowerWiringSupported is False, both the button and its menu item are hidden even
        ' with a document open. When it is True, only the button follows boolOn and the menu item
        ' is left as it was.
        If _root.PowerWiringSupported Then
            '動力配線
            viewPowerSupplyWiringToolButton.Visible = boolOn
        Else
            viewPowerSupplyWiringToolButton.Visible = False
            viewPowerSupplyMenuItem.Visible = False
        End If

        ' システムがリニューアル
        If Not (_activeSystem Is Nothing) AndAlso (_activeSystem.DrawingMode = DrawingModeKeys.系統図) Then
            ' Renewal items appear only when the active system is in DrawingModeKeys.系統図 and its
            ' OperationMode is リニューアル. A system in 平面図, or no active system, hides both.
            RenewalToolSeparator.Visible = (_activeSystem.OperationMode = OperationModeKeys.リニューアル)
            RenewalInfoMenuItem.Visible = (_activeSystem.OperationMode = OperationModeKeys.リニューアル)
        Else
            RenewalToolSeparator.Visible = False
            RenewalInfoMenuItem.Visible = False
        End If


        ' Separators copy the visibility of the button next to them, so each one is set after that
        ' button.
        toolbarSeparator4.Visible = viewRefrigerantTubingToolButton.Visible
        toolAutoTubingToolButton.Visible = boolOn
        toolAutoTubingMenuItem.Visible = boolOn
        toolbarSeparator5.Visible = toolAutoTubingToolButton.Visible

        ' In ApplicationModeKeys.国内 the branch switch follows boolOn, and in 海外版 it is always
        ' hidden. Any other mode value leaves both items untouched.
        Select Case _root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                toolSwichBranch.Visible = boolOn
                toolToolStripSeparator5.Visible = boolOn
            Case Root.ApplicationModeKeys.海外版
                toolSwichBranch.Visible = False
                toolToolStripSeparator5.Visible = False
        End Select

        ' ***機能廃止 2009/11/17
        toolPrintRangeAutoSettingMenuItem.Visible = False
        ' These print-range items and their separator are forced hidden on every refresh, whether
        ' or not a document is open.
        toolPrintRangeResetMenuItem.Visible = False
        toolToolStripSeparator6.Visible = False

        toolClearToolButton.Visible = boolOn
        toolClearMenuItem.Visible = boolOn

        toolPipingLengthCheckButton.Visible = boolOn
        ToolPipingLengthCheckMenuItem.Visible = boolOn

        toolbarSeparator6.Visible = toolClearToolButton.Visible

        ' テーブル編集ボタンの使用可否
        If Not boolOn OrElse _activeSystem Is Nothing Then
            ' With no document or no active system, table editing simply follows boolOn. With an
            ' active system it is enabled only in DrawingModeKeys.系統図, so a system shown in 平面図
            ' disables both the menu item and its toolbar button.
            toolTableEditMenuItem.Enabled = boolOn
        Else
            ' 系統選択時は系統図が選択されている場合のみ使用可
            ' 使用不可の場合はテーブル編集ダイアログを表示できない
            toolTableEditMenuItem.Enabled = (_activeSystem.DrawingMode = DrawingModeKeys.系統図)
        End If
        ' The button is copied only after both branches above, so it always matches the menu
        ' item's final state.
        toolTableEditToolButton.Enabled = toolTableEditMenuItem.Enabled

        toolActualCapacityMenuItem.Enabled = boolOn
        toolActualCapacityToolButton.Enabled = toolActualCapacityMenuItem.Enabled

        toolToolStripSeparator1.Visible = boolOn

        '↓変更箇所2013.6.17
        floorManagerToolStripButton.Visible = boolOn
        zoomAllToolStripButton.Visible = boolOn
        zoomInToolStripButton.Visible = boolOn
        zoomOutToolStripButton.Visible = boolOn
        zoomSystemToolStripButton.Visible = boolOn
        _handScrollToolStripButton.Visible = boolOn
        ' The separator after the zoom and scroll group takes its visibility from the hand-scroll
        ' button, the last button in that group.
        toolbarSeparator7.Visible = _handScrollToolStripButton.Visible
        '↑変更箇所2013.6.17

        '↓変更箇所 2015/08/18
        '最大・タブプロジェクト
        centralizedControlEquipmentManagerToolStripMenuItem.Visible = boolOn
        centralyzedControllermanagerToolStripButton.Visible = boolOn
        '↑================================================================
        viewBackgroundImageToolStripButton.Visible = boolOn
        showOriginToolStripButton.Visible = boolOn

        ' 変更箇所  Ver 1.1.7.5以降の標準機能:管理者用パスワードに関する機能 2018-01-17 (木)
        _managerModeToolStripSeparator.Visible = boolOn
        _managerModeToolStripMenuItem.Visible = boolOn

        If boolOn = True Then
            ' The label is fetched from TextManager only while a document is open. Otherwise the
            ' item is hidden and its text is left as before.
            _managerModeToolStripMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.管理者パス入力_メニュー)
        End If

        ' This block runs only with both a document and an active system. Without them, the edit,
        ' popup and system-tab items below keep whatever state an earlier call gave them.
        If boolOn = True AndAlso (_activeSystem IsNot Nothing) Then

            ' A read-only system counts as locked: boolMasterMode False disables every editing
            ' command below, including context-menu and system-tab copy and delete.
            Dim boolMasterMode As Boolean = Not _activeSystem.IsReadOnly

            editInputLineMenuItem.Enabled = boolMasterMode
            editInputFreeAngleLineMenuItem.Enabled = boolMasterMode

            editSystemCopyMenuItem.Enabled = boolMasterMode
            editSystemDeleteMenuItem.Enabled = boolMasterMode

            toolAutoTubingToolButton.Enabled = boolMasterMode
            toolAutoTubingMenuItem.Enabled = boolMasterMode

            toolClearToolButton.Enabled = boolMasterMode
            toolClearMenuItem.Enabled = boolMasterMode

            toolSwichBranch.Enabled = boolMasterMode

            popupInputLineMenuItem.Enabled = boolMasterMode
            popupCopyMenuItem.Enabled = boolMasterMode
            popupDeleteMenuItem.Enabled = boolMasterMode
            popupCutMenuItem.Enabled = boolMasterMode
            popupPasteMenuItem.Enabled = boolMasterMode

            ' システムタブの削除/コピー
            systemRemoveMenuItem.Enabled = boolMasterMode
            systemCopyMenuItem.Enabled = boolMasterMode


            If boolMasterMode = True Then
                ' For an editable system, the status line is reset to no text, no icon and black
                ' text, which clears any earlier locked notice.
                messageStatusLabel.Text = ""

                messageStatusLabel.Image = Nothing
                messageStatusLabel.ForeColor = Color.Black
            Else
                ' For a locked system, the notice language follows ApplicationMode. In any other
                ' mode the text stays unchanged, but the information icon and red colour are still
                ' applied.
                Select Case _root.ApplicationMode
                    Case Root.ApplicationModeKeys.国内
                        messageStatusLabel.Text = "特注室外機が設置されています。編集するには「ヘルプ」－「管理者用」から機能解除してください。"
                    Case Root.ApplicationModeKeys.海外版
                        messageStatusLabel.Text = "Custom-order outdoor unit installed. When editing, unlock function from ''Help'' - ''Administrator''."
                End Select

                messageStatusLabel.Image = Properties.Resources.icon_information
                messageStatusLabel.ForeColor = Color.Red

            End If


        End If


        ' 編集メニューのMenuItemをEnableにするか
        RefreshEditMenuEnabled()

        '------------------------------------------------------
        ' 確認メニューの 管線長表示ON/OFF及び、管線情報表示モードの表示設定
        '------------------------------------------------------
        If Not _root.ActiveDocument Is Nothing Then

            ' 管線長表示ON/OFF
            If _root.ActiveDocument.Properties.PipeLengthDisplayMode = TextDisplayModes.Hide Then
                ' Only Hide checks the hide item. Any other PipeLengthDisplayMode value checks the
                ' total-length item instead.
                viewHideLengthMenuItem.Checked = True
                viewShowTotalLengthMenuItem1.Checked = False
            Else
                viewHideLengthMenuItem.Checked = False
                viewShowTotalLengthMenuItem1.Checked = True
            End If

            ' 管線情報表示モード
            Select Case _root.ActiveDocument.Properties.PipeDisplayMode
                ' Exactly one of the three pipe-information items ends up checked for Hide, Code
                ' or Size. Any other value leaves the checks as they were.
                Case TextDisplayModes.Hide
                    viewHidePipeInformationMenuItem.Checked = True
                    viewShowPipeCodeMenuItem1.Checked = False
                    viewShowPipeSizesMenuItem.Checked = False
                Case TextDisplayModes.Code
                    viewHidePipeInformationMenuItem.Checked = False
                    viewShowPipeCodeMenuItem1.Checked = True
                    viewShowPipeSizesMenuItem.Checked = False
                Case TextDisplayModes.Size
                    viewHidePipeInformationMenuItem.Checked = False
                    viewShowPipeCodeMenuItem1.Checked = False
                    viewShowPipeSizesMenuItem.Checked = True
            End Select

            '均圧管表示
            If _root.ActiveDocument.Properties.BalancePipeDisplayMode = TextDisplayModes.Hide Then
                ' For balance tubes, the hide setting both updates the menu checks and turns off
                ' the balance-tube layer on the pages of every tubing system in the active
                ' document.
                viewShowBalancePipeMenuItem.Checked = False
                viewHideBalancePipeMenuItem.Checked = True

                If _activeSystem IsNot Nothing Then
                    ' On 系統図 pages the balance-tube layer is changed only while the
                    ' RefrigerantTubing layer is visible, so it stays in step with the tubing it
                    ' belongs to. On 平面図 systems, every floor page is set unconditionally.
                    For Each sys As TubingSystem In _root.ActiveDocument.TubingSystems


                        Select Case sys.DrawingMode
                            Case DrawingModeKeys.系統図
                                If sys.SdoPage.Layers(ReservedLayerKeys.RefrigerantTubing).Visible = True Then
                                    sys.SdoPage.Layers(ReservedLayerKeys.DrawingSchematicBalanceTube).Visible = False
                                End If
                            Case DrawingModeKeys.平面図
                                For Each floorItem As Floor In sys.FloorList.Values
                                    floorItem.Page.Layers(ReservedLayerKeys.DrawingCaptureBalanceTube).Visible = False
                                Next
                        End Select

                    Next
                    ' Only the active system's current page is redrawn here. In 平面図 nothing is
                    ' drawn when there is no active floor.
                    Select Case _activeSystem.DrawingMode

                        Case DrawingModeKeys.系統図
                            _activeSystem.SdoPage.Draw()
                        Case DrawingModeKeys.平面図

                            If Not _activeSystem.ActiveFloor Is Nothing Then
                                _activeSystem.ActiveFloor.Page.Draw()
                            End If

                    End Select
                End If
            Else
                ' This mirrors the hide branch above, with the same per-mode rules, but turns the
                ' balance-tube layers back on.
                viewShowBalancePipeMenuItem.Checked = True
                viewHideBalancePipeMenuItem.Checked = False

                If _activeSystem IsNot Nothing Then
                    For Each sys As TubingSystem In _root.ActiveDocument.TubingSystems


                        Select Case sys.DrawingMode
                            Case DrawingModeKeys.系統図
                                If sys.SdoPage.Layers(ReservedLayerKeys.RefrigerantTubing).Visible = True Then
                                    sys.SdoPage.Layers(ReservedLayerKeys.DrawingSchematicBalanceTube).Visible = True
                                End If
                            Case DrawingModeKeys.平面図
                                For Each floorItem As Floor In sys.FloorList.Values
                                    floorItem.Page.Layers(ReservedLayerKeys.DrawingCaptureBalanceTube).Visible = True
                                Next
                        End Select

                    Next
                    Select Case _activeSystem.DrawingMode

                        Case DrawingModeKeys.系統図
                            _activeSystem.SdoPage.Draw()
                        Case DrawingModeKeys.平面図

                            If Not _activeSystem.ActiveFloor Is Nothing Then
                                _activeSystem.ActiveFloor.Page.Draw()
                            End If

                    End Select
                End If
            End If

            ' 系統図部品表示モード
            Select Case _root.ActiveDocument.Properties.AccessoriesDisplayMode
                ' Exactly one branch-information item is checked for Hide, Code or Model. Other
                ' AccessoriesDisplayMode values leave the checks unchanged.
                Case TextDisplayModes.Hide
                    viewHideBranchInformationMenuItem.Checked = True
                    viewShowBranchCodeMenuItem.Checked = False
                    viewShowBranchModelsMenuItem.Checked = False
                Case TextDisplayModes.Code
                    viewHideBranchInformationMenuItem.Checked = False
                    viewShowBranchCodeMenuItem.Checked = True
                    viewShowBranchModelsMenuItem.Checked = False
                Case TextDisplayModes.Model
                    viewHideBranchInformationMenuItem.Checked = False
                    viewShowBranchCodeMenuItem.Checked = False
                    viewShowBranchModelsMenuItem.Checked = True
            End Select

            '室内機-分配器接続枝管長表示
            If _root.ActiveDocument.Properties.TerminalConnection = TextDisplayModes.Hide Then
                ' The terminal-connection layer is changed only on 系統図 pages whose ControlWiring
                ' layer is visible. 平面図 systems are not touched, and a redraw happens only when
                ' the active system is in 系統図.
                viewHideTerminalConnectionMenuItem.Checked = True
                viewShowTerminalConnectionMenuItem.Checked = False

                If _activeSystem IsNot Nothing Then
                    For Each sys As TubingSystem In _root.ActiveDocument.TubingSystems
                        Select Case sys.DrawingMode
                            Case DrawingModeKeys.系統図
                                Select Case sys.DrawingMode
                                    Case DrawingModeKeys.系統図
                                        If sys.SdoPage.Layers(ReservedLayerKeys.ControlWiring).Visible = True Then
                                            sys.SdoPage.Layers(ReservedLayerKeys.TerminalConnection).Visible = False
                                        End If
                                End Select
                        End Select
                    Next

                    Select Case _activeSystem.DrawingMode
                        Case DrawingModeKeys.系統図
                            _activeSystem.SdoPage.Draw()
                    End Select
                End If
            Else
                ' This is the show branch of the same rule: the layer is turned on only where the
                ' ControlWiring layer is visible.
                viewHideTerminalConnectionMenuItem.Checked = False
                viewShowTerminalConnectionMenuItem.Checked = True

                If _activeSystem IsNot Nothing Then
                    For Each sys As TubingSystem In _root.ActiveDocument.TubingSystems
                        Select Case sys.DrawingMode
                            Case DrawingModeKeys.系統図
                                Select Case sys.DrawingMode
                                    Case DrawingModeKeys.系統図
                                        If sys.SdoPage.Layers(ReservedLayerKeys.ControlWiring).Visible = True Then
                                            sys.SdoPage.Layers(ReservedLayerKeys.TerminalConnection).Visible = True
                                        End If
                                End Select
                        End Select
                    Next

                    Select Case _activeSystem.DrawingMode
                        Case DrawingModeKeys.系統図
                            _activeSystem.SdoPage.Draw()
                    End Select
                End If
            End If


            '空調機動力表示
            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                ' Power information is handled only in 海外版. It follows the same pattern, gated on
                ' the ControlWiring layer, applied to the PowerInformation layer.
                If _root.ActiveDocument.Properties.PowerInformation = TextDisplayModes.Hide Then
                    viewHidepowerInformationMenuItem.Checked = True
                    viewShowpowerInformationMenuItem.Checked = False

                    If _activeSystem IsNot Nothing Then
                        For Each sys As TubingSystem In _root.ActiveDocument.TubingSystems
                            Select Case sys.DrawingMode
                                Case DrawingModeKeys.系統図
                                    If sys.SdoPage.Layers(ReservedLayerKeys.ControlWiring).Visible = True Then
                                        sys.SdoPage.Layers(ReservedLayerKeys.PowerInformation).Visible = False
                                    End If
                            End Select
                        Next

                        Select Case _activeSystem.DrawingMode
                            Case DrawingModeKeys.系統図
                                _activeSystem.SdoPage.Draw()
                        End Select
                    End If
                Else
                    viewHidepowerInformationMenuItem.Checked = False
                    viewShowpowerInformationMenuItem.Checked = True

                    If _activeSystem IsNot Nothing Then
                        For Each sys As TubingSystem In _root.ActiveDocument.TubingSystems
                            Select Case sys.DrawingMode
                                Case DrawingModeKeys.系統図
                                    If sys.SdoPage.Layers(ReservedLayerKeys.ControlWiring).Visible = True Then
                                        sys.SdoPage.Layers(ReservedLayerKeys.PowerInformation).Visible = True
                                    End If
                            End Select
                        Next

                        Select Case _activeSystem.DrawingMode
                            Case DrawingModeKeys.系統図
                                _activeSystem.SdoPage.Draw()
                        End Select
                    End If
                End If
            Else '国内の場合
                ' In any mode other than 海外版, the power-information menu is hidden and no layers
                ' are changed.
                ShowPowerInformationToolStripMenuItem.Visible = False
            End If

        End If
        ' This sits outside the ActiveDocument check, so in 国内 the unit-selection wizard items and
        ' their separators are hidden even when no document is open. Nothing in this method shows
        ' them again.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            editAddUsingUnitSelectionWizardMenuItem.Visible = False
            editAddUsingUnitSelectionWizardToolStripMenuItem.Visible = False
            ToolStripSeparator15.Visible = False
            ToolStripSeparator16.Visible = False
        End If
    End Sub
#End Region

#Region "    ツールボタンの表示・非表示の実装"
    ''' <summary>
    ''' ツールバーのツールボタンを表示・非表示するかを制御する。
    ''' </summary>
    ''' <remarks>
    ''' 隠す前に、その対応するMenuItemが非表示かどうかをチェックする。
    ''' </remarks>
    Protected Sub RefreshToolButtons()

        ' Only the form's direct child controls are scanned, so a ToolStrip placed inside another
        ' container is not visited.
        For Each tsb As Control In Me.Controls

            If TypeOf tsb Is ToolStrip Then

                Dim ts As ToolStrip = CType(tsb, System.Windows.Forms.ToolStrip)

                For Each tsi As ToolStripItem In ts.Items
                    ' A toolbar button is linked to its menu item through Tag. Buttons with no
                    ' Tag, or with a Tag that is not a ToolStripMenuItem, are left alone.
                    If TypeOf tsi Is ToolStripButton AndAlso tsi.Tag IsNot Nothing Then
                        Dim tsbBase As ToolStripButton = CType(tsi, ToolStripButton)
                        If TypeOf tsbBase.Tag Is ToolStripMenuItem Then
                            Dim tsmiBase As ToolStripMenuItem = CType(tsbBase.Tag, ToolStripMenuItem)

                            ' Each property is assigned only when it differs, so buttons already
                            ' in step are not set again.
                            If tsbBase.Enabled <> tsmiBase.Enabled Then
                                tsbBase.Enabled = tsmiBase.Enabled
                            End If
                            If tsbBase.Checked <> tsmiBase.Checked Then
                                tsbBase.Checked = tsmiBase.Checked
                            End If
                            If tsbBase.Image IsNot tsmiBase.Image Then
                                tsbBase.Image = tsmiBase.Image
                            End If
                            Dim strTextBase As String = tsmiBase.Text
                            ' The menu text is cut at its first "(", so a text like "Save(&S)"
                            ' shows as "Save" on the button. Text without "(" is copied whole, and
                            ' a leading "(" gives an empty label.
                            If tsmiBase.Text.IndexOf("("c) >= 0 Then
                                strTextBase = tsmiBase.Text.Substring(0, tsmiBase.Text.IndexOf("("c))
                            End If
                            If tsbBase.Text <> strTextBase Then
                                tsbBase.Text = strTextBase

                            End If
                        End If
                    End If
                Next
            End If
        Next

    End Sub
#End Region


#Region "    ウィンドウの Activate/Deactivate 処理"

    ''' <summary>
    ''' The startup work in this handler must run after Load. It is kept to a single pass by
    ''' clearing _initializeActivated first, because Activated can fire again later, even just
    ''' before closing.
    ''' </summary>
    Private Sub MainWindow_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated

        '
        ' プログラム実行時の１回のみ実行される処理
        '
        If _initializeActivated Then

            '
            '各旧版との相違点の調整2009.9.29
            '
            ' フラグを消しておく（一回だけ実行する）
            ' VB2005から、FormClosing直前なのに Activated プロパティが発生してしまうので。
            _initializeActivated = False

            ' Applying startWindowState and repainting happen before the splitter layout is
            ' restored, so the layout is applied to the final window size.
            Me.WindowState = startWindowState
            Me.Refresh()

            ' メインウィンドウのサイズおよび表示状態を元に戻す
            _root.AppConfig.GetMainWindowSplitterState(Me)

            ' オブジェクトテンプレートの再構築
            ' Dimension オブジェクトのフォントサイズが、新しいイメージリストでないと
            ' 反映されない為。
            _root.InitializeImageManager()
            ' The unit image list is reloaded only after InitializeImageManager has rebuilt the
            ' image manager.
            LoadUnitImageList()

            '
            ' エラーメッセージをクリアする
            '
            messageStatusLabel.Text = ""

            ' A file given on the command line is opened only when no document is active and the
            ' path is non-empty. The system tabs are rebuilt only if OpenDocument returns True and
            ' a document is then active.
            If _documents.ActiveItem Is Nothing Then
                If Not _commandLineFilePath.Length = 0 Then                                    ' REV300 VBファイル関連付け 2015/07/13
                    If OpenDocument(_commandLineFilePath, False, False, DrawingModeKeys.系統図) Then                 ' REV300 VBファイル関連付け 2015/07/13
                        If _root.ActiveDocument IsNot Nothing Then
                            RefreshSystemTabAndSdoPages(False)   ' System objects
                        End If
                    End If
                End If
            End If

            If _root.RootRunArgs.IsTrialVersion Then
                ' Expiry is the executable file's creation time plus two calendar months. Today
                ' carries no time of day, so the expiry day itself still passes, and the check
                ' fails from the following day on.
                Dim expirationDate As DateTime = System.IO.File.GetCreationTime(Application.ExecutablePath).AddMonths(2)
                If Today > expirationDate Then
                    MessageBox.Show("The trial version has expired." & ControlChars.NewLine & "Exit the application." & ControlChars.NewLine & ControlChars.NewLine & "The expiration date has expired on " & expirationDate.ToString("MM/dd/yyyy") & ".", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' After the user dismisses the message, Application.Exit closes the
                    ' application.
                    Application.Exit()
                End If
            End If

        End If
    End Sub


    ''' <summary>
    ''' Shown runs the one-time activation when Activated has not fired yet. Because the flag is
    ''' cleared inside that routine, the startup work cannot run twice whichever event arrives
    ''' first.
    ''' </summary>
    Private Sub MainWindow_Show(sender As Object, e As System.EventArgs) Handles Me.Shown
        ' Under Mono with no window manager the form is never activated: run the first activation here.
        If _initializeActivated Then MainWindow_Activated(Me, EventArgs.Empty)
        ' The default region and the update check run after the one-time startup. The update check
        ' can show a dialog from here.
        Call selectDefaultRegionForNewProjects()
        ' アップデートチェックの更新処理を実行する ※新しいパッチが存在した場合は、ここでダイアログを表示してしまうので背景処理としては不適切
        UpDateCheck(False) '  2021/09/02 追加 Windows用アップデートチェック関連
    End Sub
#End Region

#Region "    メインウィンドウのドラッグ&ドロップ"
    ''' <summary>
    ''' Only file drops are handled. An empty list is ignored, and from several dropped files only
    ''' the first is opened.
    ''' </summary>
    Private Sub MainWindow_DragDrop(ByVal sender As Object, ByVal e As Windows.Forms.DragEventArgs) Handles Me.DragDrop

        ' Dropイベントハンドラ
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim fileList() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
            Dim amount As Integer = fileList.Length
            If amount < 1 Then
                Exit Sub
            End If
            ' The window is brought forward, and the common menu pre-routine runs before opening,
            ' so a drop behaves like a menu command.
            Activate()  ' アクティブフォームに。
            MenuClickPreRoutine()

            OpenDocument(fileList(0), False, False, DrawingModeKeys.系統図)

            ' The tabs are rebuilt and _sdoActivePage is activated and drawn whenever a document
            ' is active after the open attempt.
            If _root.ActiveDocument IsNot Nothing Then
                RefreshSystemTabAndSdoPages(False)   ' System objects
                _sdoActivePage.Activate()
                _sdoActivePage.Draw()
            End If

        End If

    End Sub

    ''' <summary>
    ''' The Copy effect is offered only for file-list data. Other data keeps the effect it arrived
    ''' with.
    ''' </summary>
    Private Sub MainWindow_DragEnter(ByVal sender As Object, ByVal e As Windows.Forms.DragEventArgs) Handles Me.DragEnter

        ' DragEnterイベントハンドラ
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If

    End Sub
#End Region

#Region "    メインウィンドウのクローズ処理の実装"

    ''' <summary>
    ''' <para>メインウィンドウを閉じる</para>
    ''' </summary>
    Private Sub MainWindow_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' メインウィンドウが閉じられる時に呼ばれる。
        ' アプリケーション終了時にXMLファイルには自身のサイズや表示状態を保存する

        '
        ' 画面の位置を XML ファイルに保存
        '
        _root.AppConfig.SetFormBounds(Me)

        ' メインウィンドウのサイズおよび表示状態を XML に保存する
        _root.AppConfig.SetMainWindowSplitterState(Me)

        ' ワーク以外の全てのオブジェクト破棄
        TerminateObjects()

    End Sub


    ''' <summary>
    ''' Closing is cancelled whenever DocumentCloseValidation returns False, so the layout saving
    ''' and teardown in FormClosed run only after every document has passed validation.
    ''' </summary>
    Private Sub MainWindow_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If DocumentCloseValidation() = False Then
            ' ドキュメント(全ドキュメント)のクローズにキャンセルされた場合はクローズ処理中断
            e.Cancel = True
        End If
    End Sub
#End Region

#Region "    メインウィンドウの表示位置の保存と読み込み"

    ''' <summary>
    ''' Size is restored before location, and SetFormPosInScreen runs last, on the bounds that
    ''' result from both.
    ''' </summary>
    Private Sub MainWindow_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' メインウィンドウのサイズおよび表示位置を最後に実行中であった時の状態に戻す
        ' 前回の起動時にユーザーが変更したサイズを取得する
        Me.Size = _root.AppConfig.GetFormSize(Me)
        Me.Location = _root.AppConfig.GetFormLocation(Me)
        _root.AppConfig.SetFormPosInScreen(Me)

        ' VB.NET にマイグレートする前は
        ' frmMainWindow_Load イベント
        ' .Show メソッド
        ' frmMainWindow_Activated イベント
        ' の順であった。
        ' VB.NET になって .Show メソッド（新）が無くなったため、元の .Show メソッドは
        ' .Show メソッド（新）と .Activate メソッドに
        ' frmMainWindow_Activated イベントは Activated メソッドになった
        ' frmMainWindow_Activated イベントは VB6 で.Show メソッドから即必ず呼ばれるという
        ' 保証がないため、それの仕様で初期化が必要（不確定）なのは .Activeted イベントに
        ' 移し、必ず呼ばれる保証のある（確定）なのは frmMainWindow_Load イベントに残す事にする。

        ' 固定データのロード
        Call FixedDatas.Load(_root, _root.RootRunArgs.MasterDataBasePath)
        ' FixedDatas.Load runs twice against the same _root: first with the master database path,
        ' then with the Excel file path.
        Call FixedDatas.Load(_root, _root.RootRunArgs.MasterDataExcelFilePath)

        ' 2012.1.6 四角パイプ アドオンプロジェクト
        ' オブジェクトコンボメンバーの作成
        ' サブプロジェクトからの参照となるべく早くロードするため、メインプロジェクトに記述
        Call RefreshComponentTreeView()                     ' コンポーネントツリービュー
    End Sub

#End Region

End Class

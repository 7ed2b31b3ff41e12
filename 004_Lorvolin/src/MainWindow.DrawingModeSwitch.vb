' Switches the main window's drawing wrapper between 平面図 and 系統図 modes, rebuilding it and
' re-subscribing its events when needed, and shows a colored label for the active system's mode.
' The file also applies the system property dialog: it refuses a smaller canvas that would leave
' equipment outside, and shifts shapes when the block count changes. Further code copies the
' active tubing system into a new, uniquely named tab, turns equipment tree clicks into wrapper
' action or input modes, runs an update check, and reacts to the wrapper's action-mode and
' active-page events. The shared state is _sdoWrapper, _currentDrawingMode, _activeSystem and
' _sdoActivePage. SelectSdoWrapper and the ActivePageChanged handler keep _sdoActivePage in step
' with the wrapper's page, and the other handlers read it from there.
Option Explicit On

Imports C1.Documents
Imports C1.Misc
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.Win.C1Input
Imports C1.Win.C1SuperTooltip
Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing
Imports Belnedex.CadRuntime
Imports Lorvolin.DrawingObjectExtensions
Imports Talvato

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

#Region "作図オブジェクト変数定義   HRKファイルの作図オブジェクトを参照するためのオブジェクト"
#End Region

#Region "フィールド変数定義"

#End Region

#Region "作図モード切り替え	 	 SelectSdoWrapperMode"
    ''' <summary>
    ''' SdoWrapper の入力モードと作図モードを切り替え
    ''' </summary>
    ''' <param name="mode">作図モード</param>
    Public Sub SelectSdoWrapper(ByVal mode As DocumentObjects.DrawingModeKeys, Optional ByVal mustReset As Boolean = False)
        ' Defaults for the case where no wrapper exists yet: no input mode, and the background
        ' image shown. Otherwise both values are read from the current wrapper, so they survive
        ' its disposal and replacement below.
        Dim nextInputMode As PpgGlobalModule.InputModeTypes = PpgGlobalModule.InputModeTypes.None
        Dim tempBackgroundImage As Boolean = True
        If _sdoWrapper IsNot Nothing Then
            '現在の入力モードを取得
            nextInputMode = _sdoWrapper.InputMode
            tempBackgroundImage = _sdoWrapper.ShowBackgroundImage
        End If
        ' Any mode other than 平面図 takes the else branch and builds the 系統図 wrapper.
        If mode = DocumentObjects.DrawingModeKeys.平面図 Then
            '作図モードが平面図モードの場合
            '現在と異なるモードが選択された場合
            If (mustReset) OrElse (mode <> _currentDrawingMode) Then
                '現在のSDOwrapperを一旦破棄し、新規にPPG用のものを生成する
                If _sdoWrapper IsNot Nothing Then
                    ' The wrapper is rebuilt only when mustReset is True or the mode differs from
                    ' _currentDrawingMode. Otherwise the existing wrapper and its subscriptions
                    ' stay as they are, so handlers are never attached to the same wrapper twice
                    ' by this method.
                    _sdoWrapper.Dispose()
                    _sdoWrapper = Nothing
                End If
                ' The 平面図 wrapper takes the carried-over input mode unchanged, including 冷媒配管_フリー.
                _sdoWrapper = _root.ObjectCreator.CreatePPGDSSdoWrapper_Drawing(_root)
                _sdoWrapper.InputMode = nextInputMode
                ' Each new wrapper needs its own subscriptions. This branch wires nine events, one
                ' fewer than the 系統図 branch.
                AddHandler _sdoWrapper.ActionModeChanged, New PPGDSSdoWrapper.ActionModeChangedEventHandler(AddressOf _sdoWrapper_ActionModeChanged)
                AddHandler _sdoWrapper.ActivePageChanged, New SdoWrapperBase.ActivePageChangedEventHandler(AddressOf _sdoWrapper_ActivePageChanged)
                AddHandler _sdoWrapper.InputModeChanged, New SdoWrapperBase.InputModeChangedEventHandler(AddressOf _sdoWrapper_InputModeChanged)
                AddHandler _sdoWrapper.ShowContextMenu, New PPGDSSdoWrapper.ShowContextMenuEventHandler(AddressOf _sdoWrapper_MouseDown)
                AddHandler _sdoWrapper.RefreshStatusMessage, New PPGDSSdoWrapper.RefreshStatusMessageEventHandler(AddressOf _sdoWrapper_RefreshStatusMessage)
                AddHandler _sdoWrapper.RefreshToolBox, New PPGDSSdoWrapper.RefreshToolBoxEventHandler(AddressOf _sdoWrapper_RefreshToolBox)
                AddHandler _sdoWrapper.ShapeSelected, New PPGDSSdoWrapper.ShapeSelectedEventHandler(AddressOf _sdoWrapper_ShapeSelected)
                AddHandler _sdoWrapper.ZoomChanged, New PPGDSSdoWrapper.ZoomChangedEventHandler(AddressOf _sdoWrapper_ZoomChanged)
                AddHandler _sdoWrapper.RefreshResult, New PPGDSSdoWrapper.RefreshResultEventHandler(AddressOf _sdoWrapper_RefreshResult)
            End If
        Else
            '作図モードが系統図モードの場合
            '現在と異なるモードが選択された場合
            If (mustReset) OrElse (mode <> _currentDrawingMode) Then
                '現在のSDOwrapperを一旦破棄し、新規にPPG用のものを生成する
                If _sdoWrapper IsNot Nothing Then
                    _sdoWrapper.Dispose()
                    _sdoWrapper = Nothing
                End If
                _sdoWrapper = _root.ObjectCreator.CreatePPGDSSdoWrapper_Schematic(_root)
                ' Only in this branch is 冷媒配管_フリー mapped to 冷媒配管, so the free-angle piping mode
                ' never carries into a 系統図 wrapper. Every other input mode passes through as it
                ' was.
                If nextInputMode = PpgGlobalModule.InputModeTypes.冷媒配管_フリー Then
                    nextInputMode = PpgGlobalModule.InputModeTypes.冷媒配管
                End If
                '一旦適当な値を設定する
                _sdoWrapper.InputMode = nextInputMode
                AddHandler _sdoWrapper.ActionModeChanged, New PPGDSSdoWrapper.ActionModeChangedEventHandler(AddressOf _sdoWrapper_ActionModeChanged)
                AddHandler _sdoWrapper.ActivePageChanged, New SdoWrapperBase.ActivePageChangedEventHandler(AddressOf _sdoWrapper_ActivePageChanged)
                AddHandler _sdoWrapper.InputModeChanged, New SdoWrapperBase.InputModeChangedEventHandler(AddressOf _sdoWrapper_InputModeChanged)
                AddHandler _sdoWrapper.ShowContextMenu, New PPGDSSdoWrapper.ShowContextMenuEventHandler(AddressOf _sdoWrapper_MouseDown)
                AddHandler _sdoWrapper.RefreshStatusMessage, New PPGDSSdoWrapper.RefreshStatusMessageEventHandler(AddressOf _sdoWrapper_RefreshStatusMessage)
                AddHandler _sdoWrapper.RefreshToolBox, New PPGDSSdoWrapper.RefreshToolBoxEventHandler(AddressOf _sdoWrapper_RefreshToolBox)
                AddHandler _sdoWrapper.ShapeSelected, New PPGDSSdoWrapper.ShapeSelectedEventHandler(AddressOf _sdoWrapper_ShapeSelected)
                AddHandler _sdoWrapper.ZoomChanged, New PPGDSSdoWrapper.ZoomChangedEventHandler(AddressOf _sdoWrapper_ZoomChanged)
                AddHandler _sdoWrapper.RefreshResult, New PPGDSSdoWrapper.RefreshResultEventHandler(AddressOf _sdoWrapper_RefreshResult)
                ' Only the 系統図 wrapper subscribes ShowCapacityErrorContextMenu, and it routes that
                ' event to _sdoWSrapper_MouseMove.
                AddHandler _sdoWrapper.ShowCapacityErrorContextMenu, New PPGDSSdoWrapper.ShowCapacityErrorContextMenuEventHandler(AddressOf _sdoWSrapper_MouseMove)
            End If
        End If
        ' Recorded after either branch so the next call compares against this mode. When the mode
        ' is unchanged and mustReset is False, only the steps from here on run, against the
        ' existing wrapper.
        _currentDrawingMode = mode
        ' Reapplies the flag captured at the start, so a rebuilt wrapper keeps the old wrapper's
        ' background setting, or True when there was no wrapper.
        _sdoWrapper.ShowBackgroundImage = tempBackgroundImage

        ' The indicator reads _activeSystem.DrawingMode rather than the mode argument, so it shows
        ' the active system's mode.
        Me.RefreshDrawingModeIndicator()
        If _activeSystem IsNot Nothing Then
            ' Binds the wrapper to the active system's page. _sdoActivePage is set directly so
            ' later handlers see the new page at once. The page is activated only when it is not
            ' Nothing, and the same page is also given to the wrapper's Sdo so both refer to one
            ' page.
            _sdoWrapper.ActivePage = _activeSystem.GetActivePage()
            _sdoActivePage = _sdoWrapper.ActivePage
            If _sdoWrapper.ActivePage Is Nothing = False Then
                _sdoWrapper.ActivePage.Activate()
            End If
            _sdoWrapper.ActiveSystem = _activeSystem
            _sdoWrapper.Sdo.ActivePage = _sdoWrapper.ActivePage
        End If
    End Sub

    ''' <summary>
    ''' 現在のモードを描画
    ''' </summary>
    Private Sub RefreshDrawingModeIndicator()
        ' Layout is suspended while text and colors change, and resumed once at the end.
        Me.wrapperNameLabel.SuspendLayout()
        ' The label is hidden unless both an active document and an active system exist.
        If _root.ActiveDocument IsNot Nothing AndAlso _activeSystem IsNot Nothing Then
            ' Any mode other than 平面図 shows the 系統図 text and color. Both cases use white text.
            If _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                wrapperNameLabel.Text = _root.TextManager.GetText(TextResourceKeys.作図モード_平面図)
                wrapperNameLabel.BackColor = Lorvolin.PpgGlobalModule.PpgConstants.CaptureMode_ImageColor
                wrapperNameLabel.ForeColor = System.Drawing.Color.White
            Else
                wrapperNameLabel.Text = _root.TextManager.GetText(TextResourceKeys.作図モード_系統図)
                wrapperNameLabel.BackColor = Lorvolin.PpgGlobalModule.PpgConstants.SchematicMode_ImageColor
                wrapperNameLabel.ForeColor = System.Drawing.Color.White
            End If
            wrapperNameLabel.Visible = True
        Else
            wrapperNameLabel.Visible = False
        End If
        Me.wrapperNameLabel.ResumeLayout()
    End Sub

    ''' <summary>
    ''' The menu item and its edit-menu counterpart both open the dialog; the returned DialogResult
    ''' is not used here.
    ''' </summary>
    Private Sub SystemPropertyMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles systemPropertyMenuItem.Click, editSystemPropertyMenuItem.Click
        ShowSystemProperty()
    End Sub

    Private Function ShowSystemProperty() As DialogResult
        ' The dialog edits _activeSystem, but nothing is applied unless the user confirms with OK.
        Dim dlg As New Lorvolin.DialogObjects.systemPropertyDialog(_root, _activeSystem)

        Dim ret As DialogResult = dlg.ShowDialog(Me)

        If ret = Windows.Forms.DialogResult.OK Then
            With _activeSystem
                Dim olddrawingArea As Integer

                ' The shrink check runs only for a 系統図 system whose new block count from the
                ' dialog is smaller than its current count. Each listed equipment image must still
                ' lie inside the reduced area, or the whole change is refused.
                If .CanvasBlockCount > Convert.ToInt32(dlg.blockSizeNumericUpDown.Value) AndAlso .DrawingMode = DocumentObjects.DrawingModeKeys.系統図 Then
                    For Each wShape As Belnedex.DrawingObjects.SdoShape In _sdoActivePage.Shapes
                        If wShape.ShapeType = SdoShapeTypes.イメージ Then
                            Dim wImage As SdoImageShape = CType(wShape, Global.Belnedex.DrawingObjects.SdoImageShape)
                            Dim checkFlg As Boolean = False
                            ' Shapes tagged with a ShapeTagItem are classified by ItemType; any
                            ' other tag goes through GetObjectType. The two type lists differ, so
                            ' the same kind of item can be checked under one tag form and not the
                            ' other.
                            If TypeOf wImage.Tag Is Lorvolin.PpgGlobalModule.ShapeTagItem Then
                                '室内機・室外機・マルチコントローラー・ヘッダーの再図範囲を制限
                                Select Case CType(wImage.Tag, Lorvolin.PpgGlobalModule.ShapeTagItem).ItemType
                                    Case Lorvolin.PpgGlobalModule.ObjectTypeKeys.室外機, Lorvolin.PpgGlobalModule.ObjectTypeKeys.室内機, Lorvolin.PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
                                        checkFlg = True
                                    Case Lorvolin.PpgGlobalModule.ObjectTypeKeys.インテリジェントコントローラ, Lorvolin.PpgGlobalModule.ObjectTypeKeys.マルチコントローラ, Lorvolin.PpgGlobalModule.ObjectTypeKeys.システムコントローラ, Lorvolin.PpgGlobalModule.ObjectTypeKeys.ゲートウェイ, Lorvolin.PpgGlobalModule.ObjectTypeKeys.通信アダプタ, Lorvolin.PpgGlobalModule.ObjectTypeKeys.コントローラアダプタ
                                        checkFlg = True
                                End Select
                            Else
                                Select Case Lorvolin.PpgGlobalModule.GetObjectType(wImage.Tag)
                                    Case Lorvolin.PpgGlobalModule.ObjectTypeKeys.室内機, Lorvolin.PpgGlobalModule.ObjectTypeKeys.室外機, Lorvolin.PpgGlobalModule.ObjectTypeKeys.マルチコントローラ
                                        checkFlg = True
                                    Case Lorvolin.PpgGlobalModule.ObjectTypeKeys.ヘッダー, Lorvolin.PpgGlobalModule.ObjectTypeKeys.追加冷媒量増分, Lorvolin.PpgGlobalModule.ObjectTypeKeys.系統分岐機, Lorvolin.PpgGlobalModule.ObjectTypeKeys.直列分岐機, Lorvolin.PpgGlobalModule.ObjectTypeKeys.標準仕様書, Lorvolin.PpgGlobalModule.ObjectTypeKeys.雑入力シートＡ２全て表示可
                                        checkFlg = True
                                    Case Lorvolin.PpgGlobalModule.ObjectTypeKeys.コントローラアダプタ
                                        checkFlg = True
                                End Select
                            End If
                            If checkFlg Then
                                ' Bounds of the reduced canvas. For example, with 5 current blocks
                                ' and 3 new ones, topY = 200*(5-3) = 400 and sideX = 200*3 = 600.
                                ' A checked shape whose Pin.X exceeds 600 or whose Pin.Y is below
                                ' 400 triggers the warning.
                                Dim topY As Integer = 200 * (.CanvasBlockCount - Convert.ToInt32(dlg.blockSizeNumericUpDown.Value))
                                Dim sideX As Double = 200 * Convert.ToInt32(dlg.blockSizeNumericUpDown.Value)
                                If wShape.Pin.X > sideX OrElse wShape.Pin.Y < topY Then
                                    System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(27437), System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                                    ' Returning here leaves the system unchanged even though the
                                    ' dialog returned OK, because ReflectionInputData has not run
                                    ' yet.
                                    Return ret
                                End If
                            End If
                        End If
                    Next

                End If

                ' The old block count is saved before the dialog values are written into the
                ' system, so a change can be detected below.
                olddrawingArea = .CanvasBlockCount
                dlg.ReflectionInputData(_activeSystem)

                ' Runs after ReflectionInputData so the wrapper's post-edit processing sees the
                ' updated system.
                Me._sdoWrapper.AfterEditProcedure(True, Nothing, Nothing)

                'TAB名称の反映
                If Me.systemC1DockingTab.SelectedTab.Text <> _activeSystem.Text Then
                    ' The tab caption is rewritten only when it differs from the system text,
                    ' which the dialog may have changed.
                    Me.systemC1DockingTab.SelectedTab.Text = _activeSystem.Text
                End If

                ' Floor tab pages are rebuilt only for a 平面図 system whose floor settings changed
                ' in the dialog.
                If _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 AndAlso dlg.FloorSettingChanged Then
                    _activeSystem.RefreshFloorTabPages()
                End If
                ' When the block count changed, every shape outside the GRID layer is selected and
                ' moved in Y by 200 per block of difference. For example, going from 3 to 5 blocks
                ' offsets each shape by +400, and going from 5 to 3 offsets it by -400.
                If olddrawingArea <> .CanvasBlockCount Then
                    For Each shape As Belnedex.DrawingObjects.SdoShape In _sdoActivePage.Shapes
                        If Not shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.GRID Then
                            shape.Select()
                        End If
                    Next shape

                    For Each shape As Belnedex.DrawingObjects.SdoShape In _sdoActivePage.Selection
                        shape.MoveOffset(0, (.CanvasBlockCount - olddrawingArea) * 200)
                        shape.Refresh()
                    Next shape

                    ' Clears the selection so the moved shapes do not stay selected after the
                    ' shift.
                    _sdoActivePage.Selection.Clear()

                    ' Recomputes the draw area, resets the zoom to 1 at the origin and redraws,
                    ' then zooms to the rectangle covering the whole paper size.
                    _sdoWrapper.RefreshDrawArea(_sdoActivePage)

                    _sdoActivePage.SetZoom(1, New Point(0, 0))
                    _sdoActivePage.Draw()


                    Dim area As Belnedex.DrawingObjects.SdoRectRegion = _
                     New Belnedex.DrawingObjects.SdoRectRegion(0, 0, _sdoActivePage.PaperSize.Width, _sdoActivePage.PaperSize.Height)
                    _sdoActivePage.ZoomArea(area)
                    ' Set only on this path, where the block count changed.
                    _autoAreaExpansionFlag = True

                End If

                ' Redraws after any OK, guarded in case there is no active page.
                If _sdoActivePage IsNot Nothing Then
                    _sdoActivePage.Draw()
                End If

                ' Results are recomputed and the full error check runs after every confirmed
                ' dialog, whether or not the block count changed.
                .RefreshResult()
                .ErrorCheck(Lorvolin.DocumentObjects.ErrorCheckRangeKeys.All)
            End With
        End If

        Return ret
    End Function

    Private Sub SystemCopyMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles systemCopyMenuItem.Click, editSystemCopyMenuItem.Click
        ' Copying is refused with a warning once there are already 99 or more tabs.
        If Me.systemC1DockingTab.TabPages.Count >= 99 Then
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 44), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' A 平面図 system is copied by CopyCaptureModeTubingSystem, which also renames risers and
        ' fits each floor. The rest of this method handles 系統図 systems.
        If _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
            '作図モードが平面図の場合
            CopyCaptureModeTubingSystem()
            Me.systemC1DockingTab.ScrollToSelectedTab()
            Exit Sub
        End If

        ' The source zoom is captured before copying so the new page can open at the same zoom.
        Dim keepZoom As Double = _activeSystem.SdoPage.Zoom

        ' The new system is added to the active document and gets its own page from the wrapper
        ' before Import copies the active system's contents into it.
        Dim newTubingSystem As DocumentObjects.TubingSystem = _documents.ActiveItem.TubingSystems.Add()
        newTubingSystem.SdoPage = Me._sdoWrapper.AddSdoPage(newTubingSystem, newTubingSystem.TabPage, False, Nothing)
        newTubingSystem.Import(_activeSystem, False, True, True, False)

        'コピー時にはコピー元のリザイズ状況を引き継がない
        For Each tube As DocumentObjects.Tube In _activeSystem.Tubes
            ' The flag is set on the source system's tubes, as they are before the copy.
            tube.SizeTextResetFlg = True
        Next

        ' Starts from the copy's text with its number incremented. While any 系統図 system already
        ' has that text, the number is incremented again and the scan restarts, so the loop ends
        ' only after a full pass finds no clash. 平面図 systems are not compared, so they do not
        ' block a name.
        Dim CopyText As String = Lorvolin.Utilitys.TextTools.NumberIncrement(newTubingSystem.Text)
        Dim copytingTime As Boolean = True
        '初期設定されたTAB名をコンフリクト
        Do
            copytingTime = False
            For Each ts As DocumentObjects.TubingSystem In _root.ActiveDocument.TubingSystems
                If ts.DrawingMode = DocumentObjects.DrawingModeKeys.系統図 AndAlso ts.Text = CopyText Then
                    CopyText = Lorvolin.Utilitys.TextTools.NumberIncrement(CopyText)
                    copytingTime = True
                    Exit For
                End If
            Next
        Loop While copytingTime
        newTubingSystem.Text = CopyText
        ' The new tab is added, selected and scrolled into view before the page zoom is set.
        systemC1DockingTab.TabPages.Add(newTubingSystem.TabPage)


        Me.systemC1DockingTab.SelectedTab = newTubingSystem.TabPage

        Me.systemC1DockingTab.ScrollToSelectedTab()

        ' The zoom is first set to 0 and then to the saved source zoom, both anchored at the
        ' origin.
        newTubingSystem.SdoPage.SetZoom(0, New System.Drawing.Point(0, 0))
        newTubingSystem.SdoPage.SetZoom(keepZoom, New System.Drawing.Point(0, 0))

        ' Marks everything for refresh before running the wrapper's post-edit processing.
        Me._sdoWrapper.SetRefreshFlg_All(True)
        Me._sdoWrapper.AfterEditProcedure(True, Nothing, Nothing)

        ' Assigns the current input mode to itself, which runs the InputMode setter again after
        ' the new page was added.
        Me._sdoWrapper.InputMode = _sdoWrapper.InputMode

    End Sub

    ''' <summary>
    ''' Copies a 平面図 system. It follows the 系統図 copy, and adds riser renaming, a name check limited
    ''' to 平面図 systems, and fitting each floor page. The 99-tab limit is checked by the caller, not
    ''' here.
    ''' </summary>
    Private Sub CopyCaptureModeTubingSystem()
        '20090901

        Dim keepZoom As Double = _activeSystem.SdoPage.Zoom

        Dim newTubingSystem As DocumentObjects.TubingSystem = _documents.ActiveItem.TubingSystems.Add()
        newTubingSystem.SdoPage = Me._sdoWrapper.AddSdoPage(newTubingSystem, newTubingSystem.TabPage, False, Nothing)
        newTubingSystem.Import(_activeSystem, False, True, True, False)

        ' The copy gets a base riser name from the owning collection, every riser in the copy
        ' takes that name, and the riser states are then refreshed.
        newTubingSystem.RiserBaseName = _activeSystem.OwnerCollection.GetBaseRiserName(newTubingSystem)
        'ライザー名をコピーした系統に書き換える
        For Each risr As DocumentObjects.Riser In newTubingSystem.Risers
            risr.RiserName = newTubingSystem.RiserBaseName
        Next
        '必要であればコピー先でも設定もクリアする
        newTubingSystem.Risers.RefreshRiserStates()

        'コピー時にはコピー元のリザイズ状況を引き継がない
        For Each tube As DocumentObjects.Tube In _activeSystem.Tubes
            tube.SizeTextResetFlg = True
        Next

        ' Same unique-name loop as in the 系統図 copy, but it compares names only against 平面図
        ' systems.
        Dim CopyText As String = Lorvolin.Utilitys.TextTools.NumberIncrement(newTubingSystem.Text)
        Dim copytingTime As Boolean = True
        '初期設定されたTAB名をコンフリクト
        Do
            copytingTime = False
            For Each ts As DocumentObjects.TubingSystem In _root.ActiveDocument.TubingSystems
                If ts.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 AndAlso ts.Text = CopyText Then
                    CopyText = Lorvolin.Utilitys.TextTools.NumberIncrement(CopyText)
                    copytingTime = True
                    Exit For
                End If
            Next
        Loop While copytingTime
        newTubingSystem.Text = CopyText

        systemC1DockingTab.TabPages.Add(newTubingSystem.TabPage)

        Me.systemC1DockingTab.SelectedTab = newTubingSystem.TabPage
        ' Same refresh sequence as the 系統図 copy, including assigning the input mode to itself.
        Me._sdoWrapper.SetRefreshFlg_All(True)
        Me._sdoWrapper.AfterEditProcedure(True, Nothing, Nothing)
        Me._sdoWrapper.InputMode = _sdoWrapper.InputMode
        ' Each floor's page is zoomed to fit its contents and redrawn.
        If newTubingSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
            For Each fl As Lorvolin.DocumentObjects.Floor In newTubingSystem.FloorList.Values
                fl.Page.ZoomAll()
                fl.Page.Draw()
            Next

        End If
    End Sub

    Private Sub SplitContainer2_SplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs)
        ' Repaints the whole form after the splitter moves. No Handles clause is attached to this
        ' handler here.
        Me.Refresh()
    End Sub

    Private Sub errorListView_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The error column takes the parent's width minus the system column and one extra pixel.
        Me.errorColumnHeader.Width = Me.errorListView.Parent.Width - Me.systemColumnHeader.Width - 1
    End Sub

    Private Sub grapherrorSplitContainer_Panel2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grapherrorSplitContainer.Resize
        ' Sizes the error column from Panel2's width, triggered when grapherrorSplitContainer
        ' resizes.
        Me.errorColumnHeader.Width = Me.Panel2.Width - Me.systemColumnHeader.Width
    End Sub

    Private Sub equipmentTreeView_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles equipmentTreeView.NodeMouseClick
        ' Nothing happens for a missing node, an untagged node, no wrapper, or no active page.
        If e.Node Is Nothing Then
            Exit Sub
        End If
        If e.Node.Tag Is Nothing Then
            Exit Sub
        End If
        If _sdoWrapper Is Nothing Then
            Exit Sub
        End If
        If _sdoWrapper.ActivePage Is Nothing Then
            Exit Sub
        End If
        Dim tvHit As TreeViewHitTestInfo
        ' Only clicks on a node's label or image act. Clicks elsewhere on the row, such as the
        ' expand glyph, are ignored.
        tvHit = equipmentTreeView.HitTest(e.Location)
        If tvHit.Location = TreeViewHitTestLocations.Label Or tvHit.Location = TreeViewHitTestLocations.Image Then
            ' When leaving 印刷範囲 mode, every layer of the active system's page is passed to
            ' SetlayerStatus first. Entering that mode enables only the PRINT_TABLE layer.
            If _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.印刷範囲 Then
                For Each layer As SdoLayer In _activeSystem.SdoPage.Layers
                    _sdoWrapper.SetlayerStatus(layer.Key, layer)
                Next layer
            End If

            ' An InputModeTypes tag selects one of five special action modes. Any other value of
            ' that type becomes the wrapper's input mode.
            If TypeOf e.Node.Tag Is PpgGlobalModule.InputModeTypes Then
                If CType(e.Node.Tag, PpgGlobalModule.InputModeTypes) = PpgGlobalModule.InputModeTypes.テキスト Then
                    ' Text entry also turns off auto-scroll on the active page.
                    Me._sdoWrapper.ActivePage.ActionMode = SdoActionModes.テキスト
                    _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.テキスト入力
                    Me._sdoWrapper.ActivePage.AutoScroll = False
                ElseIf CType(e.Node.Tag, PpgGlobalModule.InputModeTypes) = PpgGlobalModule.InputModeTypes.リンク Then
                    ' Link input needs at least two systems in the document. With fewer, a warning
                    ' is shown and the current modes are left unchanged.
                    If _root.ActiveDocument.TubingSystems.Count >= 2 Then
                        Me._sdoWrapper.ActivePage.ActionMode = SdoActionModes.None
                        _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.リンク入力
                    Else
                        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.モード_リンク配線, TestResourceOffsetKeys.Message, 2), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                ElseIf CType(e.Node.Tag, PpgGlobalModule.InputModeTypes) = PpgGlobalModule.InputModeTypes.ライザー Then
                    Me._sdoWrapper.ActivePage.ActionMode = SdoActionModes.None
                    _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.ライザー
                ElseIf CType(e.Node.Tag, PpgGlobalModule.InputModeTypes) = PpgGlobalModule.InputModeTypes.立上り Then
                    Me._sdoWrapper.ActivePage.ActionMode = SdoActionModes.None
                    _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.配管立上り立下がり
                ElseIf CType(e.Node.Tag, PpgGlobalModule.InputModeTypes) = PpgGlobalModule.InputModeTypes.印刷範囲 Then
                    Me._sdoWrapper.ActivePage.ActionMode = SdoActionModes.None
                    _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.印刷範囲
                    ' Entering 印刷範囲 mode: the selection is cleared, only the PRINT_TABLE layer is
                    ' enabled and searchable, and the PrintRange shapes on it are selected. Every
                    ' other layer is disabled and excluded from point search.
                    _sdoWrapper.ActivePage.Selection.Clear()
                    For Each laye As SdoLayer In _activeSystem.SdoPage.Layers
                        If laye.Key = PpgGlobalModule.ReservedLayerKeys.PRINT_TABLE Then
                            laye.Enabled = True
                            laye.PointSearch = True
                            For Each sodShape2 As SdoShape In laye.Shapes
                                If TypeOf sodShape2.Tag Is Lorvolin.DocumentObjects.PrintRange Then
                                    _sdoWrapper.ActivePage.Selection.Add(sodShape2)
                                End If
                            Next
                        Else
                            laye.Enabled = False
                            laye.PointSearch = False
                        End If
                    Next laye
                    _sdoWrapper.ActivePage.Draw()
                Else
                    ' Ordinary input modes reset the wrapper action mode to Normal and set the
                    ' input mode. 冷媒配管_フリー then clicks the free-angle line menu item; every other
                    ' value clicks the straight-line item.
                    Dim t As PpgGlobalModule.InputModeTypes = CType(e.Node.Tag, PpgGlobalModule.InputModeTypes)
                    _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal
                    _sdoWrapper.InputMode = t
                    If CType(e.Node.Tag, PpgGlobalModule.InputModeTypes) = PpgGlobalModule.InputModeTypes.冷媒配管_フリー Then
                        Me.editInputFreeAngleLineMenuItem.PerformClick()
                    Else
                        Me.editInputLineMenuItem.PerformClick()
                    End If
                End If
            ElseIf TypeOf e.Node.Tag Is PpgGlobalModule.ShapeTagItem Then
                ' For a ShapeTagItem, the page's action mode is cleared first. Three valve types
                ' get their own input modes; any other item starts user-shape placement with the
                ' node's tag.
                Dim tagItem As PpgGlobalModule.ShapeTagItem = CType(e.Node.Tag, PpgGlobalModule.ShapeTagItem)
                Me._sdoWrapper.ActivePage.ActionMode = SdoActionModes.None
                If tagItem.ItemType = PpgGlobalModule.ObjectTypeKeys.ボールバルブ Then
                    _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.ボールバルブ入力
                ElseIf tagItem.ItemType = PpgGlobalModule.ObjectTypeKeys.ガス管弁キット Then
                    _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.ガス管弁キット入力
                ElseIf tagItem.ItemType = PpgGlobalModule.ObjectTypeKeys.EEEバルブ Then
                    _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.EEEバルブ入力
                Else
                    _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal
                    Me._sdoWrapper.StartUserShapeMode(e.Node.Tag)
                End If
            Else
                ' Tags of any other type go straight to StartUserShapeMode with Normal action
                ' mode.
                _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal
                Me._sdoWrapper.StartUserShapeMode(e.Node.Tag)
            End If
        End If

        Return
    End Sub

    Private Sub mainSplitContainer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles mainSplitContainer.Resize
        Me.RefreshTubingSizeListViewPosition()
    End Sub

    Private Sub mainsplitContainersplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles mainSplitContainer.SplitterMoved
        Me.RefreshTubingSizeListViewPosition()
    End Sub

    Private Sub UpDateCheck(Optional ByVal showMessage As Boolean = False)
        ' The checker is chosen by application mode, and CheckStart(False) reports whether the
        ' check succeeded. Messages appear only when showMessage is True.
        Dim vc As Lorvolin.UpdateCheck.UpdateCheck = Nothing
        If Not _root Is Nothing Then
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    vc = New Lorvolin.UpdateCheck.UpdateCheck("PPGDSS40JP", "https://update.example/search/tool/PPG40JP_UpdateInfo.xml")
                Case Root.ApplicationModeKeys.海外版
                    vc = New Lorvolin.UpdateCheck.UpdateCheck("PPGDSS20ENG", "https://update-global.example/uploads/JP/technical_documents/PPG20E_UpdateInfo.xml")
            End Select
            Dim result As Boolean = vc.CheckStart(False)
            If showMessage Then
                ' Messages are tested in order: already latest, then succeeded with no update
                ' information, then failed. A failed check that also reports latest shows only the
                ' first message.
                If vc.IsLatestVer Then
                    System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 435), System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
                ElseIf (result = True AndAlso vc.UpdateInfo Is Nothing) Then
                    System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 434), System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
                ElseIf result = False Then
                    System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 436), System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                End If
            End If
            ' The update dialog appears only when the check succeeded and UpdateInfo exists.
            ' Otherwise vc is cleared and the dialog is skipped.
            If result = False OrElse vc.UpdateInfo Is Nothing Then
                vc = Nothing
            End If
        End If
        If vc IsNot Nothing Then
            ' isOversea is True only in 海外版 mode.
            Dim isOversea As Boolean = False
            If Not _root Is Nothing AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                isOversea = True
            End If
            vc.ShowUpdateInfoDialog(Me, isOversea)
        End If
    End Sub

    ''' <summary>
    ''' 作図ビューのアクションモードが変更された場合の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _sdoWrapper_ActionModeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Anchor points are shown only for 単線 and the enum range ポリライン through スプライン, which
        ' depends on the declared order of SdoActionModes.
        Dim sno As Boolean = False

        Select Case _sdoActivePage.ActionMode
            Case SdoActionModes.単線, SdoActionModes.ポリライン To SdoActionModes.スプライン
                'SdoLayerOption が選択モードならば、アンカーポイントを表示する
                sno = True
            Case Else
                sno = False
        End Select

        For Each lyr As Belnedex.DrawingObjects.SdoLayer In _sdoActivePage.Layers
            ' ANDing with Visible keeps function points hidden on hidden layers even in a drawing
            ' mode.
            lyr.FunctionPointsVisible = lyr.Visible And sno
        Next

        _sdoActivePage.Draw()

        ' When the action mode returns to None, the tree selection is cleared so no tool looks
        ' chosen.
        If _sdoActivePage.ActionMode = SdoActionModes.None Then
            Me.equipmentTreeView.SelectedNode = Nothing
        End If

    End Sub
#End Region 'End DrawingArea Start Section "作図工程イベントの検出"

#Region "イベントセクション"
    ''' <summary>
    ''' Keeps _sdoActivePage in step with the wrapper's active page. The update is skipped when
    ''' there is no wrapper.
    ''' </summary>
    Private Sub _sdoWrapper_ActivePageChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If _sdoWrapper IsNot Nothing Then
            _sdoActivePage = _sdoWrapper.ActivePage
        End If
    End Sub
#End Region

End Class

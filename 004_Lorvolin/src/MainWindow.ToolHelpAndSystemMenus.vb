' Handles the main window's Clear, piping-length check, help and system-tab commands, and
' maintains the tab strip that lists the active document's tubing systems. Each tab page's Tag
' holds its TubingSystem, and the tab order and the document's TubingSystems order are kept
' matching. Selecting a tab runs PerformSystemTabClick, which activates that system, picks the
' matching _sdoWrapper through SelectSdoWrapper and sets _sdoActivePage, which the other handlers
' then use. Adding or removing a system changes the document collection and the tab strip
' together. Several toolbar buttons call PerformClick on a menu item, so the menu handler is the
' only place the work is done.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DialogObjects
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Partial Public Class MainWindow
    Inherits Form

    '2017/07/06 左側のツリー用追加--------------------------------

#Region " Events and their handler "

#End Region

#Region "DrawingMode related"

#End Region

#Region "PropertyPage related"

#End Region

#Region " Allowable check and menu visibility/enable control process "

#End Region


#Region " Toolbar Tools Handling "

#Region " Edit - Clear "

    ''' <summary>Clear</summary>
    ''' <param name="sender">コントロール元</param>
    ''' <param name="e">イベント条件</param>
    Private Sub toolClearMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolClearMenuItem.Click
        ' Builds the confirmation text for the current input mode, then clears only that mode's
        ' objects from the active system. For any input mode not listed below, the message is just
        ' a line break followed by text 27408.
        Dim MessageText As String = ""


        Select Case _sdoWrapper.InputMode
            Case PpgGlobalModule.InputModeTypes.操作配線
                MessageText = _root.TextManager.GetText(27415)
            Case PpgGlobalModule.InputModeTypes.電源配線
                MessageText = _root.TextManager.GetText(27416)
            Case PpgGlobalModule.InputModeTypes.冷媒配管, PpgGlobalModule.InputModeTypes.冷媒配管_フリー
                MessageText = _root.TextManager.GetText(27414)
        End Select


        ' The mode-specific line comes first and the shared question follows on the next line.
        MessageText &= vbCrLf & _root.TextManager.GetText(27408)

        ' Button2 (No) is the default, so pressing Enter declines the clear.
        If MessageBox.Show(MessageText, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            '  確認メッセージで'Yes'を選択した場合

            Select Case _sdoWrapper.InputMode
                ' Clearing control wiring also resets the power-supply wiring type to None, but
                ' only when the root supports power wiring.
                Case PpgGlobalModule.InputModeTypes.操作配線
                    _activeSystem.Drawing.ClearControlWiringObjects()
                    If _root IsNot Nothing AndAlso _root.PowerWiringSupported Then
                        _activeSystem.PowerSupplyWiringType = PpgGlobalModule.PowerSupplyWiringTypeKeys.None
                    End If
                ' When power wiring is not supported, this mode clears nothing, though the refresh
                ' steps below still run.
                Case PpgGlobalModule.InputModeTypes.電源配線
                    If _root IsNot Nothing AndAlso _root.PowerWiringSupported Then
                        _activeSystem.Drawing.ClearPowerWiringObjects()
                        _activeSystem.PowerSupplyWiringType = PpgGlobalModule.PowerSupplyWiringTypeKeys.None
                    End If
                Case PpgGlobalModule.InputModeTypes.冷媒配管, PpgGlobalModule.InputModeTypes.冷媒配管_フリー
                    _activeSystem.Drawing.ClearTubingObjects()
            End Select

            ' Refresh
            _sdoWrapper.SetRefreshFlg_All(True)
            ' Every refresh flag is raised except the branch flag, which is then switched off
            ' before AfterEditProcedure runs.
            _sdoWrapper.SetRefreshFlg_Branch(False)
            _sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)

            ' The active page's undo history is discarded, so Undo cannot bring back the cleared
            ' objects or any earlier steps.
            If _sdoActivePage IsNot Nothing Then
                _sdoActivePage.UndoBuffers.Clear()
                _sdoActivePage.Selection.Clear()
                _sdoActivePage.Draw()
            End If

            ' Menu enabled states are refreshed only when the user confirmed; on No nothing is
            ' changed.
            RefreshEditMenuEnabled()
        End If
    End Sub
    Private Sub toolClearToolButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolClearToolButton.Click
        ' The toolbar button delegates to the menu item so both run the same handler.
        toolClearMenuItem.PerformClick()
    End Sub

#End Region

#Region " Tool - Piping length check "

    ''' <summary>Piping length check</summary>
    ''' <param name="sender">コントロール元</param>
    ''' <param name="e">イベント条件</param>
    ''' <remarks>処理概要：<br/>
    ''' <history>
    ''' 2007/10/10 側面図モード対応<br/>
    ''' </history></remarks>
    Private Sub toolPipingLengthCheckMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolPipingLengthCheckMenuItem.Click
        ' Finds the first tube with Length = 0, scanning systems and then their tubes in document
        ' order, and opens the tube-length editor on it. selected ends both loops after the first
        ' match.
        Dim selected As Boolean = False

        For Each tubingSystem As TubingSystem In _root.ActiveDocument.TubingSystems
            For Each tube As Tube In tubingSystem.Tubes
                If tube.Length = 0 Then

                    ' A tube in another system makes that system's tab the selected one; the tab
                    ' selection handler switches _sdoActivePage before the page is drawn and
                    ' searched below.
                    If tubingSystem IsNot _activeSystem Then
                        For Each tabPage As C1.Win.C1Command.C1DockingTabPage In systemC1DockingTab.TabPages
                            If tabPage.Tag Is tubingSystem Then
                                systemC1DockingTab.SelectedTab = tabPage
                                _sdoActivePage.Draw()
                                Exit For
                            End If
                        Next
                    End If

                    ' Only shapes on _sdoActivePage are searched. For a 平面図 system that is the
                    ' active floor's page, so the editor opens only when the tube's shape is on
                    ' that floor.
                    For Each sdoTube As SdoShape In _sdoActivePage.Shapes
                        If TypeOf sdoTube.Tag Is Tube AndAlso tube Is DirectCast(sdoTube.Tag, Tube) Then
                            ' Call tubinglength change modeless window.
                            _sdoWrapper.EditTubingLength(sdoTube)
                            Exit For
                        End If
                    Next
                    ' selected is set even when no shape on the page carries the tube, so the
                    ' message below appears only when no zero-length tube exists in any system.
                    selected = True
                    Exit For
                End If
            Next
            If selected Then Exit For
        Next

        If selected = False Then
            Dim myTextCaption As String
            Dim myTextMessage As String
            ' Caption and message both come from the main-window text resources, one from the
            ' toolbar range and one from the message range.
            myTextCaption = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Toolbar, 26)
            myTextMessage = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 84)
            MessageBox.Show(myTextMessage, myTextCaption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If

    End Sub

    ''' <summary>
    ''' Delegates to the menu item so the button and the menu share one handler.
    ''' </summary>
    Private Sub toolPipingLengthCheckButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolPipingLengthCheckButton.Click
        Me.ToolPipingLengthCheckMenuItem.PerformClick()
    End Sub

#End Region

#Region " Tool - Generate schematics "
    ''' <summary>
    ''' Delegates to the schematic menu item, whose handler does the work.
    ''' </summary>
    Private Sub generateSchematicButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolGenerateSchematicButton.Click
        toolGenerateSchematicMenuItem.PerformClick()
    End Sub

#End Region

#End Region

#Region " Edit - Redo / Undo Properties setup "

#End Region

#Region " Help Menu Item Handling "

#Region " Help - About... "
    ''' <summary>ヘルプメニューのリリース情報を開く</summary>
    ''' <param name="sender">コントロール操作が発生したコントロールを受け取る</param>
    ''' <param name="e">押されたボタンの状態を受け取る</param>
    ''' <remarks>ヘルプボタンをクリックしたときに発生するイベントのリリース情報を表示する</remarks>
    Private Sub helpAboutMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles helpAboutMenuItem.Click
        ' Runs the shared pre-menu routine before showing the About dialog through the root's
        ' dialog set.
        MenuClickPreRoutine()

        _root.Dialogs.ShowAboutDialog()

    End Sub

#End Region

#Region " Help - 意見送付ページ, ダウンロードサイト "

    ''' <summary>
    ''' One handler serves both web-page menu items; sender decides which URL text key is read.
    ''' </summary>
    Private Sub helpHomePageMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles helpOpinionHomePageMenuItem.Click, helpDownloadHomePageMenuItem.Click
        MenuClickPreRoutine()

        Cursor = Cursors.WaitCursor

        ' The opinion-page item uses the URL key; any other sender, here the download item, uses
        ' URL2.
        Dim myTxtResKey As TextResourceKeys = If(sender Is helpOpinionHomePageMenuItem, TextResourceKeys.URL, TextResourceKeys.URL2)

        Dim siteUrl As String = _root.TextManager.GetText(myTxtResKey)

        Try
            ' Process.Start with a URL opens it in the system's default handler; any failure is
            ' caught so the menu command never throws.
            System.Diagnostics.Process.Start(siteUrl)

        Catch ex As Exception
            ' The cursor is reset before the message box, so no wait cursor shows while the error
            ' is on screen.
            Cursor = Cursors.Default
            MessageBox.Show(_root.TextManager.GetFormattedText(27409, siteUrl) & Environment.NewLine _
                            & Environment.NewLine _
                            & ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        ' Runs after both success and the caught error, so the wait cursor never stays.
        Cursor = Cursors.Default

    End Sub

#End Region

#Region " Help - Check Update "

    ''' <summary>
    ''' True is passed to the shared update check when the user starts it from the Help menu.
    ''' </summary>
    Private Sub helpCheckUpdateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles helpCheckUpdateToolStripMenuItem.Click
        UpDateCheck(True)
    End Sub

#End Region

#End Region

#Region " Main Window Form level routine "

    ''' <summary>
    ''' Rebuilds the whole system tab strip from the active document, makes the first tab active,
    ''' then resets input mode, background image and zoom on every page.
    ''' </summary>
    Private Sub RefreshSystemTabAndSdoPages(Optional ByVal pageClear As Boolean = False)

        Dim NewTubingSystem As TubingSystem


        ' A document with no systems gets one new system first, so TabPages(0) below always has a
        ' tab to select.
        If _documents.ActiveItem.TubingSystems.Count = 0 Then

            'システムタブが０個の場合、新しいシステムタブを生成する。
            NewTubingSystem = _documents.ActiveItem.TubingSystems.Add("", _documents.ActiveItem.StartingDrawingMode)
            ' The new system gets a unique name built from the base name given in the run
            ' arguments.
            NewTubingSystem.Text = _documents.ActiveItem.TubingSystems.GetUniqueText(_root.RootRunArgs.NewSystemBaseName)
            NewTubingSystem.DrawingMode = _root.ActiveDocument.StartingDrawingMode
            _currentDrawingMode = DrawingModeKeys.None

            ' The wrapper for the new system's mode is chosen before its page is made, and only
            ' 系統図 systems get an SdoPage here.
            SelectSdoWrapper(NewTubingSystem.DrawingMode, False)
            If NewTubingSystem.DrawingMode = DrawingModeKeys.系統図 Then
                NewTubingSystem.SdoPage = _sdoWrapper.AddSdoPage(NewTubingSystem, NewTubingSystem.TabPage, False, Nothing)
            Else
                NewTubingSystem.SdoPage = Nothing
            End If
            NewTubingSystem.Activate()
        End If
        ' BeginUpdate and EndUpdate enclose the clear and the re-adding of every tab so the
        ' control redraws once.
        systemC1DockingTab.BeginUpdate()

        systemC1DockingTab.TabPages.Clear()
        ' --  Add TubingSystem Tab Pages
        For Each TubingSystem As TubingSystem In _documents.ActiveItem.TubingSystems

            ' Each system's own wrapper is selected before its pages are made, so pages are built
            ' by the wrapper for that system's drawing mode.
            SelectSdoWrapper(TubingSystem.DrawingMode, False)

            ' Create SystemTabPage, add to C1DockingTab ,Create SdoPages
            ' (added before its floor pages are made, so their windows are made on the shown tab)
            systemC1DockingTab.TabPages.Add(TubingSystem.TabPage)
            ' Update Floor Tab Pages and Create Floor SdoPages
            If TubingSystem.DrawingMode <> DrawingModeKeys.系統図 Then
                ' Systems in any mode other than 系統図 keep their drawings on floor pages, which are
                ' made here instead of a single SdoPage.
                TubingSystem.RefreshFloorTabPages()
            End If
            If TubingSystem.SystemName = "GPAC-2-3-0" Then
            End If
            ' Building Schematic objects call
            TubingSystem.AfterOpenProcedure()
        Next
        ' Activate first tab
        systemC1DockingTab.SelectedTab = systemC1DockingTab.TabPages(0)
        ' The first tab is selected explicitly and then activated through PerformSystemTabClick.
        PerformSystemTabClick()

        ' After all systems are built, the wrapper is set back to the active system's mode, this
        ' time with True.
        SelectSdoWrapper(_activeSystem.DrawingMode, True)

        systemC1DockingTab.EndUpdate()

        ' Load Component treeview
        If equipmentTreeView.Nodes.Count = 0 Then
            ' The component tree is loaded only if it is still empty; later rebuilds keep the
            ' existing nodes.
            RefreshComponentTreeView()
        End If

        ' Refresh
        _sdoWrapper.SetRefreshFlg_All(True)
        ' All refresh flags are raised except AutoRAPValve before AfterEditProcedure runs.
        _sdoWrapper.SetRefreshFlg_AutoRAPValve(False)

        _sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)

        ' 系統図 systems start in 冷媒配管 input mode; every other mode starts in 冷媒配管_フリー.
        _sdoWrapper.InputMode = If(_activeSystem.DrawingMode = DrawingModeKeys.系統図, PpgGlobalModule.InputModeTypes.冷媒配管, PpgGlobalModule.InputModeTypes.冷媒配管_フリー)


        ' The wrapper setting, the menu check and the toolbar check are set together so they
        ' agree.
        _sdoWrapper.ShowBackgroundImage = True
        viewBackgroundImageToolStripMenuItem.Checked = True
        viewBackgroundImageToolStripButton.Checked = True
        ' 平面図 systems zoom each floor page to fit; every other system is set to 100 percent at
        ' origin (0,0) on its single SdoPage.
        For Each system As TubingSystem In _root.ActiveDocument.TubingSystems
            If system.DrawingMode = DrawingModeKeys.平面図 Then
                For Each floor In system.FloorList.Values
                    floor.Page.ZoomAll(False)
                    floor.Page.Draw()
                Next
            Else
                system.SdoPage.SetZoom(100, New Point(0, 0))
                system.SdoPage.Draw()
            End If
        Next
        ' Cleared after the rebuild so no earlier cancel request carries over.
        _root.ActiveDocument.CancelMessage = False

    End Sub

#End Region

#Region " TabControl related routine "

    ''' <summary>
    ''' A double-click opens system properties only when it lands inside the selected tab's header
    ''' bounds, not elsewhere on the control.
    ''' </summary>
    Private Sub systemC1DockingTab_DoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles systemC1DockingTab.MouseDoubleClick
        If systemC1DockingTab.SelectedTab IsNot Nothing Then
            ' Find tubing system tabpage in tab collection based on cordinate in the event.
            If systemC1DockingTab.SelectedTab.TabBounds.Contains(e.Location) Then
                systemPropertyMenuItem.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A right-click shows the tab context menu at the click point; the schematic item and its
    ''' separator are shown only for 平面図 systems.
    ''' </summary>
    Private Sub systemC1DockingTab_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles systemC1DockingTab.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If _activeSystem IsNot Nothing Then
                Me.generageSchematicToolStripSeparator.Visible = _activeSystem.DrawingMode = DrawingModeKeys.平面図
                Me.popupGenerateSchematicToolStripMenuItem.Visible = _activeSystem.DrawingMode = DrawingModeKeys.平面図
            End If
            ' e.Location is already in the tab control's coordinates, which is the control the
            ' menu is shown relative to.
            systemTabContextMenuStrip.Show(systemC1DockingTab, e.Location.X, e.Location.Y)
        End If
    End Sub

    Private Sub systemC1DockingTab_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles systemC1DockingTab.SelectedIndexChanged
        ' This flag is set first, even when no tab is selected.
        _treeViewRestoreCancel = True

        ' A negative index means no tab is selected, so nothing is activated.
        If systemC1DockingTab.SelectedIndex < 0 Then Exit Sub

        ' The previous cursor is saved and restored at the end, after the menu refresh.
        Dim defaultCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        ' Capture TubingSystemTab class object from tab property
        With Me.systemC1DockingTab
            Dim systemTabPage As C1.Win.C1Command.C1DockingTabPage = .TabPages(systemC1DockingTab.SelectedIndex)

            ' A tab whose Tag is not a TubingSystem is reported by its text and skips activation,
            ' but scrolling and menu refresh still run.
            If TypeOf systemTabPage.Tag Is TubingSystem Then
                Dim selectedSystem As TubingSystem = DirectCast(systemTabPage.Tag, TubingSystem)

                ' If the newly selected tab holds the system that is already active and a page is
                ' open, the tab has only moved, so the document order is changed to match instead
                ' of reactivating.
                If _activeSystem Is selectedSystem And Not _sdoWrapper.ActivePage Is Nothing Then
                    If .TabPages.Count > 1 Then ' Change tab order

                        ' A tab moved to index 0 goes before the system now on tab 1; otherwise it
                        ' goes after the system on the previous tab. With tabs A,B,C and A dragged
                        ' to index 2, A is placed after B.
                        If systemC1DockingTab.SelectedIndex = 0 Then
                            Dim prevFirstTubingSystemTCD As TubingSystem = DirectCast(.TabPages(1).Tag, TubingSystem)
                            _root.ActiveDocument.TubingSystems.MovePositionBefore(selectedSystem, prevFirstTubingSystemTCD.Key)
                        Else
                            Dim prevTubingSystemTCD As TubingSystem = DirectCast(.TabPages(systemC1DockingTab.SelectedIndex - 1).Tag, TubingSystem)
                            _root.ActiveDocument.TubingSystems.MovePositionAfter(selectedSystem, prevTubingSystemTCD.Key)
                        End If

                    End If
                Else
                    ' The clipboard is reset only when switching between systems of different
                    ' drawing modes.
                    If _activeSystem.DrawingMode <> selectedSystem.DrawingMode Then
                        _root.ResetClipboard()
                    End If
                    ' The size-up refresh flag is lowered before the new system is activated.
                    _sdoWrapper.SetRefreshFlg_SizeUp(False)

                    ' Call SystemTabClick procedure
                    PerformSystemTabClick()
                End If
            Else
                MessageBox.Show(systemTabPage.Text & " - tabpage is invalid.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End With

        ' Keeps the selected tab header in view after a reorder or a switch.
        systemC1DockingTab.ScrollToSelectedTab()

        Me.RefreshMenuItems()
        Cursor.Current = defaultCursor

    End Sub

    ''' <summary>
    ''' Activates the system on the selected tab, chooses its wrapper and active page, and refreshes
    ''' tube info and the joint list. SelectedIndex must be 0 or more when this is called.
    ''' </summary>
    Private Sub PerformSystemTabClick()

        Dim systemTabPage As C1.Win.C1Command.C1DockingTabPage = systemC1DockingTab.TabPages(systemC1DockingTab.SelectedIndex)

        If TypeOf systemTabPage.Tag Is TubingSystem Then

            Dim selectedSystem As TubingSystem = DirectCast(systemTabPage.Tag, TubingSystem)

            ' A tab whose system is no longer in the document is left as it is.
            If _root.ActiveDocument.TubingSystems.Contains(selectedSystem.Key) Then

                ' Reactivate tubing system
                _root.ActiveDocument.TubingSystems(selectedSystem.Key).Activate()

                ' The wrapper follows the document's active system after Activate, and InputMode
                ' is assigned to itself so its setter runs again on that wrapper.
                SelectSdoWrapper(_root.ActiveDocument.ActiveSystem.DrawingMode, False)
                ' Set InputMode variable
                _sdoWrapper.InputMode = _sdoWrapper.InputMode
                '' Tubing length check
                If _activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
                    ' 系統図 systems draw on one SdoPage; other modes use the active floor's page.
                    ' With no active floor, _sdoActivePage keeps its previous value.
                    _sdoActivePage = _activeSystem.SdoPage
                Else
                    If _activeSystem.ActiveFloor IsNot Nothing Then
                        _sdoActivePage = _activeSystem.ActiveFloor.Page
                    End If
                End If

                ' The second length-check picture box and the extra tube-info tab page are
                ' refreshed only in 国内 application mode.
                Me.tubingLengthCheckPictureBox.Refresh()
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then Me.tubingLengthCheckPictureBox2.Refresh()
                ' Tube info and the joint list are updated after _sdoActivePage is set, so they
                ' follow the newly active system.
                UpdateTubeInfo()

                ' Refresh joint list
                UpdateJointList()

                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    RefreshVisibleTubeInfoTabpage2()
                End If



                End If

        End If

    End Sub

#End Region

#Region " System Menu CuMenuItems Handler "

#Region " System - Add System "

    ' サブメソッド メニュー仮登録 System - Add System (Schematic)
    Private Sub SystemAddMenuItem_Click_Schematic(ByVal sender As Object, ByVal e As EventArgs) Handles systemAddMenuItem.Click, editSystemAddSchematicMenuItem.Click

        ' At 99 tabs no new system is added and a message is shown.
        If systemC1DockingTab.TabPages.Count >= 99 Then
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 44), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Creates a 系統図 system with a unique name, adds its tab, builds its page and selects it,
        ' then runs a full error check before the error list is reloaded.
        Dim newSystem As TubingSystem
        Dim newSystemTabPage As C1.Win.C1Command.C1DockingTabPage

        ' Create TubingSystem object, Add to DocumentObjects
        newSystem = _root.ActiveDocument.TubingSystems.Add(_root.ActiveDocument.TubingSystems.GetUniqueText(_root.RootRunArgs.NewSystemBaseName), Lorvolin.DocumentObjects.DrawingModeKeys.系統図)
        newSystem.DrawingMode = DrawingModeKeys.系統図
        newSystemTabPage = newSystem.TabPage

        ' Add TubingSystem tab page to C1DockingTab
        systemC1DockingTab.TabPages.Add(newSystem.TabPage)

        'アクティブシステム用sdoWrapper設定
        Dim sdoPage As SdoPage
        SelectSdoWrapper(newSystem.DrawingMode, False)
        ' The wrapper for 系統図 is selected first so AddSdoPage builds the page for this mode on the
        ' new tab.
        sdoPage = _sdoWrapper.AddSdoPage(newSystem, newSystem.TabPage, False, Nothing)
        _sdoWrapper.RefreshDrawArea(sdoPage)

        ' The page is stored on the system before the tab is selected, so the selection handler
        ' can find it.
        newSystem.SdoPage = sdoPage
        ' Activate new tab page to show Sdo page
        systemC1DockingTab.SelectedTab = newSystemTabPage
        ' Set zoom rate 100 percent
        newSystem.SdoPage.SetZoom(100, New Point(0, 0))
        ' Call ErrorCheck() first thing to avoid potential problems in _activeSystem.ErrorList.ToArray() things below
        newSystem.ErrorCheck(ErrorCheckRangeKeys.All)
        ' Reloads the list from the error check just run.
        ReloadErrorList()

        ' Refresh Drawing Area
        _sdoWrapper.InputMode = _sdoWrapper.InputMode
        ' Refresh Component treeview
        RefreshComponentTreeView()


    End Sub

    'サブメニュー仮登録追加　キャプチャー呼び出し
    ' サブメソッド メニュー仮登録 System - Add System (キャプチャー呼び出し)
    Private Sub SystemAddMenuItem_Click_Capture(ByVal sender As Object, ByVal e As EventArgs) Handles editSystemAddCaptureToolStripMenuItem.Click, editSystemAddCaptureMenuItem.Click

        ' Same 99-tab limit as for a 系統図 system.
        If systemC1DockingTab.TabPages.Count >= 99 Then
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 44), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If


        ' A 平面図 system needs at least one floor in the document. With none, the user may open the
        ' floor manager, and the add stops if there are still no floors afterwards or the user
        ' says No.
        If _root.ActiveDocument.Floors.Count = 0 Then
            If MessageBox.Show( _
                _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 39) & vbCrLf & _
                _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 40), _
                Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                tempFloorManagerToolStripMenuItem.PerformClick()
                If _root.ActiveDocument.Floors.Count = 0 Then Exit Sub
            Else
                Exit Sub
            End If
        End If

        ' Creates a 平面図 system with a unique name; its tab is added before its floor pages are
        ' made.
        Dim newSystem As TubingSystem
        Dim newSystemTabPage As C1.Win.C1Command.C1DockingTabPage

        ' Create TubingSystem object, Add to DocumentObjects
        newSystem = _root.ActiveDocument.TubingSystems.Add(_root.ActiveDocument.TubingSystems.GetUniqueText(_root.RootRunArgs.NewSystemBaseName), Lorvolin.DocumentObjects.DrawingModeKeys.平面図)
        newSystem.DrawingMode = DrawingModeKeys.平面図
        newSystemTabPage = newSystem.TabPage

        ' Add TubingSystem tab page to C1DockingTab
        systemC1DockingTab.TabPages.Add(newSystem.TabPage)
        ' The 平面図 wrapper is selected before RefreshFloorTabPages builds the floor pages.
        SelectSdoWrapper(newSystem.DrawingMode, False)
        newSystem.RefreshFloorTabPages()


        ' Activate new tab page to show Sdo page
        systemC1DockingTab.SelectedTab = newSystemTabPage
        ' Set zoom rate 100 percent
        If newSystem.DrawingMode = DrawingModeKeys.系統図 Then
            ' Each floor page of a 平面図 system is zoomed to fit and drawn; the single-page branch
            ' here is for 系統図.
            newSystem.SdoPage.SetZoom(100, New Point(0, 0))
        Else
            For Each floor In newSystem.FloorList.Values
                floor.Page.ZoomAll(False)
                floor.Page.Draw()
            Next
        End If
        ' Call ErrorCheck() first thing to avoid potential problems in _activeSystem.ErrorList.ToArray() things below
        newSystem.ErrorCheck(ErrorCheckRangeKeys.All)
        ' Reloads the error list from the error check just run.
        ReloadErrorList()

        ' A system with no floors opens the properties dialog on its floor-setting tab. Anything
        ' other than OK removes the new system without confirmation, since it is still the
        ' selected tab.
        If newSystem.FloorList.Count = 0 Then
            ' Show TubingSystemDialog
            newSystem.ShowFloorSettingTab = True
            If ShowSystemProperty() <> DialogResult.OK Then
                ' Remove tab page if DialogResult is 'Cancel'
                SystemRemove(False)
                Exit Sub
            End If
            ' After OK the wrapper is reselected with True and the new system activated, so its
            ' floors set in the dialog are shown.
            SelectSdoWrapper(_activeSystem.DrawingMode, True)
            newSystem.Activate()
        End If

        ' Refresh Drawing Area
        _sdoWrapper.InputMode = _sdoWrapper.InputMode
        ' Refresh Component treeview
        RefreshComponentTreeView()

        ' The user is asked whether to save; Yes saves the active document.
        Dim dr As DialogResult = MessageBox.Show(_root.TextManager.GetText(27443), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
        If dr = DialogResult.Yes Then
            '保存はsdb保存
            _documents.ActiveItem.Save()
        End If

    End Sub

#End Region

#Region " Add using Unit selection Wizard "


    ''' <summary>
    ''' Runs the unit selection wizard and, on OK, turns the system it built into a new 系統図 system
    ''' in the document, then adds tubing automatically.
    ''' </summary>
    Private Sub AddUsingUnitSelectionWizardToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles editAddUsingUnitSelectionWizardMenuItem.Click, editAddUsingUnitSelectionWizardToolStripMenuItem.Click
        Dim wizardMainDlg As WizardMainDialog = New WizardMainDialog(_root, Nothing)
        ' The dialog's TubingSystem is used only after OK; on cancel nothing is added.
        If wizardMainDlg.ShowDialog(Me) = DialogResult.OK Then
            Dim newSystem As TubingSystem
            Dim newSystemTabPage As C1.Win.C1Command.C1DockingTabPage

            ' Create TubingSystem object, Add to DocumentObjects
            newSystem = _root.ActiveDocument.TubingSystems.Add(_root.ActiveDocument.TubingSystems.GetUniqueText(_root.RootRunArgs.NewSystemBaseName), Lorvolin.DocumentObjects.DrawingModeKeys.系統図)
            newSystemTabPage = newSystem.TabPage

            ' Add TubingSystem tab page to C1DockingTab
            _root.MainWindow.systemC1DockingTab.TabPages.Add(newSystem.TabPage)

            'アクティブシステム用sdoWrapper設定
            Dim sdoPage As SdoPage
            ' The tab and page are made first so Import copies the wizard's system into a system
            ' that already has its SdoPage.
            _root.MainWindow.SelectSdoWrapper(newSystem.DrawingMode, False)
            sdoPage = _root.MainWindow.SdoWrapper.AddSdoPage(newSystem, newSystem.TabPage, False, Nothing)
            newSystem.SdoPage = sdoPage

            ' copy from cloned system to new system.
            newSystem.Import(wizardMainDlg.TubingSystem, False, True, True, False)
            ' The unique name is set again after Import, so it is the final name whatever Import
            ' wrote.
            newSystem.Text = _root.ActiveDocument.TubingSystems.GetUniqueText(_root.RootRunArgs.NewSystemBaseName)

            ' Activate new tab page to show Sdo page
            _root.MainWindow.systemC1DockingTab.SelectedTab = newSystemTabPage
            ' Refresh Drawing Area
            _root.MainWindow.SdoWrapper.RefreshDrawArea(sdoPage)

            ' Set zoom rate 100 percent
            newSystem.SdoPage.SetZoom(100, New Point(0, 0))
            ' InputMode is assigned to itself so its setter runs again for the new page, before
            ' AutoTubing adds the tubing.
            _root.MainWindow.SdoWrapper.InputMode = _root.MainWindow.SdoWrapper.InputMode

            ' automatically add tubing.
            AutoTubing()
        End If
        ' Runs on OK and on cancel; the form from ShowDialog is not disposed when it closes.
        wizardMainDlg.Dispose()
    End Sub

#End Region

#Region " System - Remove System "

    ' System - Remove System
    Private Sub SystemRemoveMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles systemRemoveMenuItem.Click, editSystemDeleteMenuItem.Click
        ' From the menus the user is always asked to confirm; SystemRemove(False) skips the
        ' question.
        SystemRemove(True)
    End Sub

    ' System - Remove System
    Private Sub SystemRemove(ByVal showMsg As Boolean)
        ' Removes the selected tab's system, the link systems pointing to it in other systems and
        ' its controller groups. The last system is never removed; with one system a message is
        ' shown only when showMsg is True.
        If (_root.ActiveDocument.TubingSystems.Count > 1) Then
            ' More than 2 tubing system exists

            ' Back up current tubing system key
            Dim ctd As Integer = DirectCast(systemC1DockingTab.SelectedTab.Tag, TubingSystem).Key

            ' Get system from key.
            If _root.ActiveDocument.TubingSystems.Contains(ctd) Then

                ' Store the index.  It must be considered when remove tab page.
                Dim i As Integer = _root.ActiveDocument.TubingSystems.IndexOf(ctd)

                ' bRemove is True after a Yes to the question (default No), or at once when
                ' showMsg is False.
                Dim bRemove As Boolean = False

                If showMsg Then
                    If MessageBox.Show(_root.TextManager.GetFormattedText(27411, _root.ActiveDocument.TubingSystems.Item(ctd).Text), _
                                       Application.ProductName, _
                                       MessageBoxButtons.YesNo, _
                                       MessageBoxIcon.Exclamation, _
                                       MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        bRemove = True
                    End If
                Else
                    bRemove = True
                End If

                If bRemove Then

                    ' The tab to select next is the current index, or the one before when the
                    ' removed tab is last. With three tabs and index 2 selected, curIndex is 1;
                    ' with index 0 selected, it stays 0.
                    Dim curIndex As Integer = If(systemC1DockingTab.SelectedIndex < systemC1DockingTab.TabPages.Count - 1, systemC1DockingTab.SelectedIndex, systemC1DockingTab.SelectedIndex - 1)

                    ' Remove tabpage from tab page collection
                    systemC1DockingTab.TabPages.Remove(DirectCast(systemC1DockingTab.SelectedTab.Tag, TubingSystem).TabPage)

                    ' There was more than one system, so at least one tab is left and curIndex is
                    ' normally in range after the removal.
                    If (curIndex >= 0) And (curIndex <= systemC1DockingTab.TabPages.Count - 1) Then
                        ' Set null to force the developers
                        ' to track the changes in selected tabpage object
                        systemC1DockingTab.SelectedTab = Nothing

                        systemC1DockingTab.SelectedIndex = curIndex
                        ' The handler is called directly so the new tab is activated. The removed
                        ' system is still _activeSystem, so the handler switches systems instead
                        ' of treating this as a reorder.
                        systemC1DockingTab_SelectedIndexChanged(systemC1DockingTab, New EventArgs)
                    End If


                    ' Remove link system object and its shape
                    For Each tubingSystem As TubingSystem In _root.ActiveDocument.TubingSystems
                        ' Every other system is searched for link systems whose TubingSystemKey is
                        ' the removed system's key.
                        If tubingSystem.Key <> ctd Then
                            Dim bRemoved As Boolean = False
                            Dim bCanceled As Boolean = False
                            ' After each removal the For Each stops and the Do loop starts a new
                            ' scan, so the collection is never enumerated after it is changed; the
                            ' loop ends on a scan that removes nothing.
                            Do
                                bRemoved = False
                                For Each linkSystem As LinkSystem In tubingSystem.LinkSystems
                                    If linkSystem.TubingSystemKey = ctd Then
                                        If linkSystem.Shape IsNot Nothing Then
                                            If tubingSystem.SdoPage.Shapes.Contains(DirectCast(linkSystem.Shape, SdoShape)) Then
                                                tubingSystem.SdoPage.Shapes.Remove(DirectCast(linkSystem.Shape, SdoShape), True)
                                            End If
                                        End If
                                        ' The link's shape is removed from the page first, if
                                        ' present, then the link itself is removed.
                                        tubingSystem.LinkSystems.Remove(linkSystem)
                                        bRemoved = True
                                        bCanceled = True
                                        ' bCanceled stays True after any removal, so that system's
                                        ' wiring, shape order and page are refreshed once after
                                        ' the loop.
                                        Exit For
                                    End If
                                Next
                            Loop While bRemoved

                            ' Refresh management
                            If bCanceled Then
                                ' Control wiring and its decoration are rebuilt before the shape
                                ' order is collected and the page redrawn.
                                tubingSystem.Drawing.RefreshControlWire()
                                tubingSystem.Drawing.RefreshControlWiringDecoration()
                                _sdoWrapper.CollectShapeOrder(tubingSystem.SdoPage.Shapes)
                                tubingSystem.SdoPage.Draw()
                            End If
                        End If
                    Next

                    ' Remove system group in controller tree
                    Dim removeList As List(Of CentralizedControllerNode) = New List(Of CentralizedControllerNode)
                    ' Controller nodes of type 系統 bound to the removed system are collected first
                    ' and removed in a second loop, so Controllers is not changed while it is
                    ' enumerated.
                    For Each controllerNode As CentralizedControllerNode In _root.ActiveDocument.Controllers
                        If controllerNode.Type = CentralControllerNodeTypes.系統 AndAlso _
                            DirectCast(controllerNode.RelatedObject, TubingSystem).Key = ctd Then
                            removeList.Add(controllerNode)
                        End If
                    Next
                    For Each controllerNode As CentralizedControllerNode In removeList
                        _root.ActiveDocument.Controllers.Remove(controllerNode)
                    Next

                    ' TubingSystem 削除後、Dispose しない
                    _root.ActiveDocument.TubingSystems.Remove(ctd)

                    ' Link system numbers are renumbered after the system is removed.
                    _root.ActiveDocument.RefreshLinkSystemNumbers()

                End If
            End If

            ' Tubing System 1個 or Tubing System削除後
            _root.ActiveDocument.TubingSystems.ErrorCheck(ErrorCheckRangeKeys.All)
        Else
            ' One(or less) tubing system exists
            If showMsg Then
                ' With one system or fewer nothing is removed, and the message appears only when
                ' showMsg is True.
                MessageBox.Show(_root.TextManager.GetText(27418), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        End If

    End Sub

#End Region


#End Region

End Class

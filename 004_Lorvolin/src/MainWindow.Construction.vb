' Builds and tears down the main form, and reacts to a few of its own events. The constructor
' localizes the window and its menus with the root's text manager and restores the saved window
' state. It subscribes to document events, fills the capture-mode text zoom choices, and on short
' screens moves the input lists onto two extra docking tabs. It then refreshes the title, menus,
' toolbar and history in that order. Undo resets are posted as a window message, so the reset runs
' later in WndProc rather than inside the caller. Teardown drops the drawing wrappers and active
' page and system before disposing the root object last.
Option Strict Off
Option Explicit On

Imports Belnedex.CadDrawing.O19_12
Imports Belnedex.BaseCollections
Imports Belnedex.DrawingObjects
Imports C1.C1Pdf
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DialogObjects
Imports Lorvolin.InputObjects
Imports Lorvolin.TubingSegmentList
Imports Lorvolin.HydraulicCalculateClass

Imports Lorvolin.TubingSystemSchemeClasses
Imports Lorvolin.SdoUtilities
Imports Lorvolin.WS_Models

Imports C1.Win.TreeView
Imports C1.Windows.Printing
Imports Lorvolin.ContextMenuTool
Imports Belnedex.Utilities


'[Partial class] MAINWND
Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read from the app configuration in the constructor, with Normal as the fallback; the
    ''' constructor turns a saved Minimized state into Normal so the window never starts minimized.
    ''' </summary>
    Protected startWindowState As FormWindowState = FormWindowState.Normal  'メインウィンドウの表示状態


    '------------------------------------------------------------------------------------------
    '表示に関する定数・変数（Main（システム図）の描画ユニットなど）





    '
    '       状態
    '
    Protected _initializeActivated As Boolean = True    'メインウィンドウ初回フォーカス取得時の一部イベント処理実行の有無


    Private _lastDXFSaveFolder As String = ""

    ''' <summary>
    ''' Set to True in the constructor when the screen working area is no taller than
    ''' _baseWorkingAreaHeight, which is the case where the lists are moved onto the extra tabs.
    ''' </summary>
    Private _isLowWorkingAreaHeight As Boolean = False

    Private _lastCurrentY2 As Single = 342

    ''' <summary>
    ''' Starts with no drawing mode selected.
    ''' </summary>
    Private _currentDrawingMode As DrawingModeKeys = DrawingModeKeys.None

    '*****************************************************************************************
    Public Sub New(ByVal root As Root, _
                   ByVal _commandLineFilePath As String)

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        _root = root
        ' The text manager localizes the window itself and then each menu strip separately.
        _brandLogoImagePanel.BackgroundImage = Properties.Resources.lorvolin_logo_small
        _root.TextManager.InitializeWindow(Me)
        _root.TextManager.InitializeControl(Me.mainMenuStrip)
        _root.TextManager.InitializeControl(Me.popupEditMenuStrip)
        _root.TextManager.InitializeControl(Me.systemTabContextMenuStrip)

        ' Working area of the screen that shows this form, read before any layout so the
        ' short-screen branch below can test its height.
        Dim workingArea As Rectangle = Screen.GetWorkingArea(Me)
        ' The form opens as Normal here; the saved state is only recorded in startWindowState at
        ' this point.
        WindowState = FormWindowState.Normal
        Me.startWindowState = _root.AppConfig.GetFormWindowState(Me, FormWindowState.Normal)
        If startWindowState = FormWindowState.Minimized Then
            ' 最小化状態にはしない
            Me.startWindowState = FormWindowState.Normal
        End If

        Me.Text = Application.ProductName
        Me._root = _root
        Me._commandLineFilePath = _commandLineFilePath

        Me._documents = Me._root.Documents
        ' Document collection events are wired before any refresh call, so later additions and
        ' history changes reach this window.
        AddHandler Me._documents.ItemAdded, AddressOf Me._documents_ItemAdded
        AddHandler Me._documents.FileAccessHistryChanged, AddressOf Me._documents_FileAccessHistryChanged

        ' The popup menu item reuses the localized text of the main edit menu item, so both show
        ' the same caption.
        editInputLineMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.メニュー_編集, 2)
        popupInputLineMenuItem.Text = editInputLineMenuItem.Text

        'Works_2013_2タブ再設計
        debugMenuItem.Visible = False
        hideUnitToolButton.Visible = False
        saveDXFDiagramMenuItem.Visible = False
        loadDXFDiagramMenuItem.Visible = False
        viewTubingLengthMenuItem.Visible = False
        viewJointInformationMenuItem.Visible = False

        popupDebugToolStripMenuItem.Visible = False


        'システム図キャプチャ時、図面キャプチャ時の表示倍率が変わる文字サイズの扱い
        Dim capModeFontSizeIndexes As New List(Of Decimal) From {10, 9, 8, 7, 6, 5, 4, 3, 2, 1.5D, 1, 0.5D}
        ' Each zoom value becomes one ZoomRatio that is added both to the toolbar combo box and as
        ' a dropdown menu item. Tag keeps the ZoomRatio object, so the click handler reads the
        ' value back without parsing the text; for example, 1.5D shows as ZoomRatio.ToString and
        ' is stored later as 1.5F.
        For Each zoomValue As Decimal In capModeFontSizeIndexes
            Dim zoomRatio As New PpgGlobalModule.ZoomRatio(zoomValue)
            _captureModeTextZoomRatioToolStripComboBox.Items.Add(zoomRatio)

            Dim tsmiZoomRatio As ToolStripItem = viewCaptureModeTextZoomRatioToolStripMenuItem.DropDownItems.Add(zoomRatio.ToString)
            tsmiZoomRatio.Tag = zoomRatio
            AddHandler tsmiZoomRatio.Click, AddressOf CaptureModeTextZoomRatioChanged
        Next


        ' Column index 4 is relabelled, so the list view needs at least five columns.
        tubeListView.Columns(4).Text = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, 149)

        '作業領域が低解像度（画面サイズ縮小）の場合に、入力リスト、管長リスト、リニューアルリストを一つの
        '縦長の入力パネル（入力系統/支線入力パネル）にまとめる
        If workingArea.Height <= _baseWorkingAreaHeight Then

            Me._isLowWorkingAreaHeight = True


            'タブページ　入力系統タブ　低解像度
            Dim InputSystemC1TabPage As New C1.Win.C1Command.C1DockingTabPage
            ' The new page goes in at index 1, shifting the later pages; the branch page below is
            ' inserted at index 3 of the already-shifted collection.
            InformationC1DockingTab.TabPages.Insert(1, InputSystemC1TabPage)
            InputSystemC1TabPage.Text = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Tab, 3)
            InputSystemC1TabPage.CaptionText = InputSystemC1TabPage.Text
            InputSystemC1TabPage.BackColor = Color.White

            With tubeListView
                .Parent = InputSystemC1TabPage
                .Location = New Point(3, 3)
                ' Fills the page with a 3-pixel margin on every side; width and height are the
                ' page size minus twice the offset, i.e. minus 6.
                .Size = New Size(InputSystemC1TabPage.Width - (.Left * 2), InputSystemC1TabPage.Height - (.Top * 2))
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            End With

            ' A control has only one parent, so the same assignments on the branch tab below leave
            ' these two panels on that tab.
            DiamJudgePanel.Parent = InputSystemC1TabPage
            DiamJudgePanel3.Parent = InputSystemC1TabPage


            With RenewalListView
                .Parent = InputSystemC1TabPage
                .Location = New Point(3, 3)
                ' Same origin as the tube list, but the height is the fixed _renewalListHeight
                ' instead of the page height.
                .Size = New Size(InputSystemC1TabPage.Width - (.Left * 2), MainWindow._renewalListHeight)
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            End With

            'タブページ 支線変更　タブ 低解像度
            Dim BranchChangeC1TabPage As New C1.Win.C1Command.C1DockingTabPage
            InformationC1DockingTab.TabPages.Insert(3, BranchChangeC1TabPage)
            ' Uses the same text key as the input tab above, so both added tabs get the same
            ' caption.
            BranchChangeC1TabPage.Text = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Tab, 3)
            BranchChangeC1TabPage.CaptionText = BranchChangeC1TabPage.Text
            BranchChangeC1TabPage.BackColor = Color.White

            With tubeListView2
                .Parent = BranchChangeC1TabPage
                .Location = New Point(3, 3)
                .Size = New Size(BranchChangeC1TabPage.Width - (.Left * 2), BranchChangeC1TabPage.Height - (.Top * 2))
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            End With


            DiamJudgePanel.Parent = BranchChangeC1TabPage
            DiamJudgePanel3.Parent = BranchChangeC1TabPage

            With RenewalListView2
                .Parent = BranchChangeC1TabPage
                .Location = New Point(3, 3)
                .Size = New Size(BranchChangeC1TabPage.Width - (.Left * 2), MainWindow._renewalListHeight)
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            End With
        End If

        'ツールバーボタン用アイコンの追加
        general16x16ImageList.Images.Add("icon_check", Properties.Resources.icon_check)

        ' ツールボタンの初期化
        InitializeToolButtons()

        ' メインウィンドウ状態の初期化
        RefreshTitle()
        ' Title, menus, toolbar, edit-menu state and file history are refreshed only after
        ' InitializeToolButtons has run.
        RefreshMenuItems()
        RefreshToolButtons()
        RefreshEditMenuEnabled()
        RefreshDocumentFileAccessHistrys()


        '情報パネルの初期化
        InformationC1DockingTab.SelectedTab = resultC1TabPage

        ' Multiline lets the tab headers wrap onto more rows instead of scrolling.
        InformationC1DockingTab.MultiLine = True

        'Works_2013_2タブ再設計
        _tempResultC1TabPage2 = resultC1TabPage2
        ' The two pages are kept in fields before they are removed below, so the page objects stay
        ' reachable after they leave the tab collection.
        _tempBranchC1TabPage2 = branchC1TabPage2

        'Works_2013_2タブ再設計
        InformationC1DockingTab.TabPages.Remove(resultC1TabPage2)
        InformationC1DockingTab.TabPages.Remove(branchC1TabPage2)


        Dim g As Graphics
        Dim sz As SizeF
        ' Measures the localized plan-view mode caption in the label's font to size the mode
        ' indicator.
        g = wrapperNameLabel.CreateGraphics

        sz = g.MeasureString(_root.TextManager.GetText(TextResourceKeys.作図モード_平面図), wrapperNameLabel.Font)

        ' The Graphics object from CreateGraphics is disposed right after measuring.
        g.Dispose()
        ' Adds 20% slack to the measured width; for example, a 100-pixel string gives a 120-pixel
        ' label placed at ClientSize.Width minus 122, flush right with a 2-pixel gap.
        wrapperNameLabel.Width = CInt(sz.Width * 1.2)
        wrapperNameLabel.Location = New Point(ClientSize.Width - wrapperNameLabel.Width - 2, 0)

        RefreshDrawingModeIndicator()

        ' The trial label is shown only when the run arguments mark a trial version.
        trialVersionLabel.Visible = _root.RootRunArgs.IsTrialVersion


    End Sub

    '------------------------------------------------------------------------------
    ' ※ Protected 変数定義部
    '------------------------------------------------------------------------------

    '
    '       描画ユニット
    '

    '
    '       文書
    '

    '
    '       システム
    '

    Private Sub TerminateObjects()
        'CADユニットを解放する

        '
        '       描画ユニット
        '
        _sdoWrapper = Nothing
        ' The references to the schematic and capture drawing wrappers are released together with
        ' the main one.
        _sdoWrapper_Schematic = Nothing
        _sdoWrapper_DrawingCapture = Nothing

        '
        '       最後に描画されていたページ
        '
        _sdoActivePage = Nothing


        '
        '       システム
        '
        _activeSystem = Nothing

        'ルートオブジェクトの終了処理
        _root.Dispose()
    End Sub

    ''' <summary>
    ''' 表示/キャプチャモードのテキスト表示倍率が変更された時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="eventArgs"></param>
    Private Sub CaptureModeTextZoomRatioChanged(ByVal sender As Object, ByVal eventArgs As EventArgs)
        ' The sender is cast to a menu item, and its owner's dropdown holds all the zoom choices.
        Dim clickedMenuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

        'チェックマーク（チェック状態）の更新
        For Each item As ToolStripMenuItem In DirectCast(clickedMenuItem.OwnerItem, ToolStripMenuItem).DropDownItems
            ' Unchecks every sibling, so exactly one zoom choice stays checked, like a radio
            ' group.
            If item IsNot clickedMenuItem Then
                item.Checked = False
            End If
        Next
        clickedMenuItem.Checked = True

        'テキスト倍率の反映
        Dim zoomRatio As PpgGlobalModule.ZoomRatio = DirectCast(clickedMenuItem.Tag, PpgGlobalModule.ZoomRatio)

        ' The Decimal zoom value is stored as a Single on the active document's properties, so an
        ' active document must exist when a choice is clicked.
        Me._documents.ActiveItem.Properties.CaptureModeTextZoomRatio = Convert.ToSingle(zoomRatio.ZoomValue)

        For Each tubingSystem As TubingSystem In Me._documents.ActiveItem.TubingSystems
            ' Only systems in plan-view mode are rebuilt; their accessories are regenerated and
            ' the information layer is refreshed before each floor page is redrawn with the new
            ' text zoom.
            If tubingSystem.DrawingMode = DrawingModeKeys.平面図 Then
                tubingSystem.Drawing.GenerateTubingAccessories()

                tubingSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)

                For Each floorObject As Floor In tubingSystem.FloorList.Values
                    floorObject.Page.Draw()
                Next

            End If
        Next

    End Sub


    '------------------------------------------------------------------------------
    ' ※ Protected メソッド定義部
    '------------------------------------------------------------------------------


    Protected Sub LoadUnitImageList()

        ' 図面上の機器のアイコン

        With unitImageList.Images

            ' Copies the image manager's icons, skipping any key already in the list.
            For Each key As String In Me._root.ImageManager.Images.Keys
                If Not .ContainsKey(key) Then
                    .Add(key, Me._root.ImageManager.GetImage(key))
                End If
            Next

            '   本体サイズを反映するためのアイコンの追加
            .Add("toolbox_outdoorunit_pac", Properties.Resources.toolbox_outdoorunit_pac)
            .Add("toolbox_outdoorunit_ghp", Properties.Resources.toolbox_outdoorunit_ghp)
            .Add("toolbox_indoorunit", Properties.Resources.toolbox_indoorunit)
            .Add("toolbox_branch", Properties.Resources.toolbox_branch)
            .Add("toolbox_header", Properties.Resources.toolbox_header)
            .Add("toolbox_controller", Properties.Resources.toolbox_controller)

            '   氷蓄熱ユニットアイコンをツールバー用に追加
            .Add("toolbox_iceunit", Properties.Resources.toolbar_iceunit)

            ' SVキット・CSVキットのツールボックス用の追加
            .Add("toolbox_svkit", Properties.Resources.toolbox_svkit)
            .Add("toolbox_csvkit", Properties.Resources.toolbox_csvkit)

            ' TRIPLE用の追加
            .Add("toolbox_triple_left", Properties.Resources.toolbox_triple_left)
            .Add("toolbox_triple_top", Properties.Resources.toolbox_triple_top)
            .Add("toolbox_triple_right", Properties.Resources.toolbox_triple_right)
            .Add("toolbox_triple_bottom", Properties.Resources.toolbox_triple_bottom)

            ' ボール弁アイコンを追加
            .Add("toolbox_ballvalve", Properties.Resources.toolbox_ballvalve)

            ' RAP
            .Add("toolbox_rap_valve", Properties.Resources.toolbox_rap_valve)

            ' EEE評価
            .Add("toolbox_eee_valve", Properties.Resources.toolbox_eee_valve)

            'ひとくち用SVKit(HMS横着用)
            .Add("toolbox_ssvkit", Properties.Resources.toolbox_ssvkit)

            ' ICCSサイト用
            .Add("toolbox_ic", Properties.Resources.toolbox_ic)
            .Add("toolbox_mc", Properties.Resources.toolbox_mc)
            .Add("toolbox_sc", Properties.Resources.toolbox_sc)
            .Add("toolbox_gw", Properties.Resources.toolbox_gw)
            .Add("toolbox_ca", Properties.Resources.toolbox_ca)
            .Add("toolbox_st", Properties.Resources.toolbox_st)

            ' Tシート電源線・通信線入力用文字定義
            .Add("input_tube", Properties.Resources.Input_Tube)
            .Add("input_tube_free", Properties.Resources.Input_Tube_Free)
            .Add("input_controlwire", Properties.Resources.Input_ControlWire)
            .Add("input_powersupplywire", Properties.Resources.Input_PowerSupplyWire)

            '
            '       ツールバー用画像
            '

            .Add("toolbox_drawline", Properties.Resources.toolbox_drawline) '描画用
            .Add("toolbox_text", Properties.Resources.toolbox_text)
            .Add("toolbox_link", Properties.Resources.toolbox_link)
            .Add("toolbox_reducer", Properties.Resources.toolbox_reducer)
            .Add("toolbox_riser", Properties.Resources.toolbox_riser)
            .Add("toolbox_updown", Properties.Resources.toolbox_updown)
            .Add("toolbox_PrintRange", Properties.Resources.toolbox_PrintRange)

            '国内向けマルチ用通信機器追加
            If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                .Add("toolbox_oc", Properties.Resources.toolbox_oc)
            End If


            'リニューアルの場合のみ
            If Me._root.RenewalSupported = True Then
                .Add("Renewal_TubeLength", Properties.Resources.Input_Length)
                .Add("Renewal_TubeDiameter", Properties.Resources.Input_TubeDiameter)

                'リニューアルメニュー3
                .Add("Renewal_BrabchSelect", Properties.Resources.Input_Branch)

            End If
            'ELBのアイコン追加

            If Me._root.PowerWiringSupported = True Then
                .Add("toolbox_elb", Properties.Resources.toolbox_elb)
            End If



            ' Both HR box icons depend on HR box support.
            If Me._root.HRBoxSupported Then
                .Add("toolbox_hrbox", Properties.Resources.toolbox_hrbox)
                .Add("toolbox_hrbox_w", Properties.Resources.toolbox_hrbox_w)
            End If

            ' シーケンサおよびリレーボードアイコン
            .Add("seripara_io", Properties.Resources.seripara_io)
            .Add("relay_board", Properties.Resources.relay_board)

            '
        End With

        ' 図面上の機器のアイコン
        equipmentTreeView.ImageList = unitImageList

    End Sub


    Public Sub ResetUndoBuffers()
        ' PostMessage only queues the request, so the reset runs in WndProc after the current
        ' message has finished rather than inside the caller.
        PostMessage(Me.Handle, WM_RESET_UNDOBUFFERS, IntPtr.Zero, IntPtr.Zero)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The two custom messages return without base processing; any other message for this
        ' window goes on to the base form.
        If m.HWnd = Me.Handle Then
            Select Case m.Msg
                Case WM_RESET_UNDOBUFFERS
                    ' With no active system the message is consumed without doing anything;
                    ' otherwise the undo buffer is cleared and the edit menu is re-evaluated to
                    ' match.
                    If Me._activeSystem IsNot Nothing Then
                        Me._activeSystem.ResetUndoBuffer()
                        RefreshEditMenuEnabled()
                    End If

                    Return
                Case WM_RELEASE_DEBUGINFORMATIONWINDOW
                    ' The reference to the debug information dialog is dropped when the release
                    ' message arrives.
                    Me._debugInformationDialog = Nothing
                    Return
            End Select

            MyBase.WndProc(m)
        End If
    End Sub

    Public Sub RefreshComponentTreeView()
        ' The domestic application mode uses the JP tree builder; every other mode uses the OS
        ' one.
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            RefreshComponentTreeView_JP()
        Else
            RefreshComponentTreeView_OS()
        End If
    End Sub

End Class

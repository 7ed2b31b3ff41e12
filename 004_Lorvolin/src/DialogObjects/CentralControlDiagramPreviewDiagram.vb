' Shows a preview window that draws a centralized-controller system diagram onto an SDO drawing
' canvas. The constructor builds the canvas and wrapper, and Load fills the toolbar combo box with
' top-level controllers. Load then posts a custom window message so the first controller is
' selected only after loading finishes. Each selection change deletes the generated layers,
' regenerates the diagram for the chosen root and zooms to it. The zoom, grid and close buttons
' act on the same active page, and window size and position are restored on open and saved on
' close.
Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjects.BaseCollections
Imports Lorvolin.DocumentObjects
Namespace DialogObjects
Partial Public Class CentralControlDiagramPreviewDiagram

#Region "PInvoke Declaration"
    Private Shared Function PostMessage(ByVal hWnd As IntPtr, ByVal Msg As UInt32, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
        ' Mono has no user32.dll: the message is queued on the window's own message loop instead.
        Dim target As CentralControlDiagramPreviewDiagram = DirectCast(Control.FromHandle(hWnd), CentralControlDiagramPreviewDiagram)
        ' BeginInvoke queues the call, so WndProc runs later on the UI thread rather than inside
        ' the caller; the window handle must already exist.
        target.BeginInvoke(New MethodInvoker(Sub() target.WndProc(Message.Create(hWnd, CInt(Msg), wParam, lParam))))
        Return True
    End Function
    Private Const WM_USER As Integer = &H400
    ''' <summary>
    ''' Custom message that tells WndProc to select the default controller.
    ''' </summary>
    Private Const WM_SET_DEFAULTCONTROLLER As Integer = WM_USER + 1
#End Region

#Region "Private Members"

    ''' <summary>
    ''' Shared state: the root gives text, image and config services, and the active page is the
    ''' only canvas all handlers draw on.
    ''' </summary>
    Private _root As Root = Nothing
    Private _sdoWrapper As CentralControllerDiagramSdoWrapper = Nothing
    Private _sdoActivePage As SdoPage = Nothing
    Private _controllers As CentralizedControllerNodes = Nothing
#End Region

    Public Sub New(root As Root, controllers As CentralizedControllerNodes)
        MyBase.New()
        _root = root
        InitializeComponent()
        InitializeForm()
        _root.TextManager.InitializeControl(Me._mainToolStrip)
        AddHandler Me.FormClosed, AddressOf this_FormClosed

        ' The window title comes from the text resources through _root.
        Me.Text = _root.TextManager.GetText(TextResourceKeys.画面_集中制御系統図, 1)
        root.TextManager.InitializeWindow(Me)
        ' _sdoWrapper is passed ByRef so that InitializeSdoCanvas assigns the field itself.
        Call InitializeSdoCanvas(_sdoWrapper, Me._containerPanel)
        ' Stored after canvas setup and read only when Load and selection changes run.
        _controllers = controllers
    End Sub


#Region "Private Methods"
    Private Sub CentralControlDiagramPreviewDiagram_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me._centralControllerToolStripComboBox.BeginUpdate()
        Me._centralControllerToolStripComboBox.Items.Clear()
        'Root Node を洗い出す(Rule CC-2 に基づき)
        For Each controller As CentralizedControllerNode In _controllers
            ' Only parentless controllers with at least one child are offered; a lone controller
            ' with no children is left out.
            If controller.Parent Is Nothing AndAlso controller.Childs.Count > 0 Then
                Me._centralControllerToolStripComboBox.Items.Add(controller)
            End If
        Next
        ' Posting instead of selecting directly lets SelectedIndexChanged fire after Load has
        ' returned and the list has been filled.
        CentralControlDiagramPreviewDiagram.PostMessage(Me.Handle, Me.WM_SET_DEFAULTCONTROLLER, 0, 0)
        Me._centralControllerToolStripComboBox.EndUpdate()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg
            Case Me.WM_SET_DEFAULTCONTROLLER
                If Me._centralControllerToolStripComboBox.Items.Count > 0 Then
                    ' Clearing first forces SelectedIndexChanged to fire even when item 0 was
                    ' already selected.
                    Me._centralControllerToolStripComboBox.SelectedItem = Nothing
                    Me._centralControllerToolStripComboBox.SelectedItem = Me._centralControllerToolStripComboBox.Items(0)
                End If
            Case Else
                ' Every other message keeps the normal form handling.
                MyBase.WndProc(m)
        End Select
    End Sub

    Private Sub InitializeSdoCanvas(ByRef sdoWrapper As CentralControllerDiagramSdoWrapper, container As Panel)

        sdoWrapper = New CentralControllerDiagramSdoWrapper(_root)
        sdoWrapper.BlockCount = 20
        ' The page is created inside the given panel and then activated, fitted and drawn once
        ' before any diagram exists.
        _sdoActivePage = sdoWrapper.AddSdoPage(container)


        _sdoActivePage.Activate()
        sdoWrapper.RefreshDrawArea(_sdoActivePage)
        _sdoActivePage.ZoomAll()
        _sdoActivePage.Draw()

        'コントロール レイヤーのみを使うため、他のレイヤーを無効化する
        For Each layer As SdoLayer In _sdoActivePage.Layers
            layer.Enabled = False
            layer.PointSearch = False
        Next

        _sdoActivePage.WindowScrollbarVisible = True
        _sdoActivePage.AutoScroll = False
        ' Area-zoom mode, with scrollbars shown and auto-scroll off.
        _sdoActivePage.OperationMode = SdoOperationModes.AreaZoom
    End Sub

    Private Sub zoomAllToolStripButton_Click(sender As Object, e As EventArgs) Handles zoomAllToolStripButton.Click
        If Me._sdoActivePage IsNot Nothing Then
            Me._sdoActivePage.ZoomAll(False)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves both buttons and tells them apart by sender.
    ''' </summary>
    Private Sub zoomInOutToolStripButton_Click(sender As Object, e As EventArgs) Handles zoomInToolStripButton.Click, zoomOutToolStripButton.Click
        If Me._sdoActivePage IsNot Nothing Then
            If sender Is Me.zoomInToolStripButton Then
                Me._sdoActivePage.ZoomIn(0)
            Else
                Me._sdoActivePage.ZoomOut(0)
            End If
        End If
    End Sub

    Private Sub zoomSystemToolStripButton_Click(sender As Object, e As EventArgs) Handles zoomSystemToolStripButton.Click
        If Me._sdoActivePage IsNot Nothing Then
            ' Collects only shapes whose layer key is 12 or 100 and zooms to their combined
            ' bounds, using GetMarginRect with 30.
            Dim shapes As New SdoShapeCollection(Me._sdoActivePage)
            For Each shape As SdoShape In Me._sdoActivePage.Shapes
                Select Case shape.LayerKey
                    Case 12, 100
                        shapes.Add(shape)
                End Select
            Next

            Dim rect As SdoRectRegion = PpgGlobalModule.GetMarginRect(shapes.GetAllRangeRect, 30)
            Me._sdoActivePage.ZoomArea(rect)
        End If
    End Sub

    Private Sub _centralControllerToolStripComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _centralControllerToolStripComboBox.SelectedIndexChanged
        ' Ignores an empty selection and any item that is not a controller node.
        If Me._centralControllerToolStripComboBox.SelectedItem Is Nothing OrElse
           TypeOf Me._centralControllerToolStripComboBox.SelectedItem Is CentralizedControllerNode = False Then
            Exit Sub
        End If

        'SDO から、再生成する図面部分を削除
        Dim layerKeys As New List(Of PpgGlobalModule.ReservedLayerKeys) From {PpgGlobalModule.ReservedLayerKeys.Accessories, PpgGlobalModule.ReservedLayerKeys.Unit, PpgGlobalModule.ReservedLayerKeys.Information, PpgGlobalModule.ReservedLayerKeys.Controllers, PpgGlobalModule.ReservedLayerKeys.ControlWiring, PpgGlobalModule.ReservedLayerKeys.ControlWiringDecoration}
        ' Removes the earlier diagram's shapes on these reserved layers so the regenerated one
        ' does not draw over them.
        Me._sdoWrapper.RemoveShapesByLayerKeys(Me._sdoActivePage, layerKeys)

        Dim activeRoot As CentralizedControllerNode = CType(Me._centralControllerToolStripComboBox.SelectedItem, CentralizedControllerNode)

        ' A new generator is built for each selection, using the full controller list, but it
        ' draws only from activeRoot.
        Dim g As CentralControllerDiagramGenerater = New CentralControllerDiagramGenerater(_controllers, _root.ImageManager, _root)
        ' On success the view is fitted to the new shapes; either way the page is redrawn at the
        ' end.
        If g.Generate(_sdoActivePage, activeRoot) = True Then
            'コントロールが増えて中央になけなしの一応フィットさせておく
            zoomSystemToolStripButton.PerformClick()
        Else
            MessageBox.Show("An error occurred while generating the system diagram.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        _sdoActivePage.Draw()
    End Sub

    Private Sub showGridToolStripButton_Click(sender As Object, e As EventArgs) Handles showGridToolStripButton.Click
        ' The check state is toggled here by the handler, and the grid layer's visibility follows
        ' it.
        Me.showGridToolStripButton.Checked = Not Me.showGridToolStripButton.Checked 'グリッド表示
        Me._sdoActivePage.Layers(PpgGlobalModule.ReservedLayerKeys.Grid).Visible = Me.showGridToolStripButton.Checked 'グリッド表示
        Me._sdoActivePage.Draw()
    End Sub

#Region "Initialize form"
    Public Sub InitializeForm()
        ' Skipped in the designer, where _root is not set; only resizable borders restore a saved
        ' size and position.
        If Me.DesignMode = False Then
            If Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If
    End Sub

    Private Sub this_FormClosed(sender As Object, e As FormClosedEventArgs)
        ' Uses the same border check as InitializeForm, so bounds are saved only for forms whose
        ' size was restored.
        If Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

#End Region

    Private Sub _closeButton_Click(sender As Object, e As EventArgs) Handles _closeButton.Click
        Me.Close()
    End Sub
#End Region
End Class
End Namespace

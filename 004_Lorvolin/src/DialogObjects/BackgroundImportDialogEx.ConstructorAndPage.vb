' Builds the background-import dialog around a working copy of a drawing page and writes the
' result back to the source page. The constructor imports the source page into a page on the
' dialog's own drawing root, locks sizes on the reserved capture layers, binds toolbar commands to
' the copy, and fills the help text and opacity choices. LoadPage reduces the copy to its
' background layers, and UpdatePage then replaces the source page's background layers and shapes
' with the copy's, recording deletions, edits and additions in one undo buffer on the source page.
' The copy's Saved flag links the two steps: both set it True, so UpdatePage changes the source
' only after the copy has been modified since.
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.Utilities

Namespace DialogObjects
Partial Public Class BackgroundImportDialogEx
    Inherits System.Windows.Forms.Form

    '背景調整モードデフォルト設定
    Private _backGroundAdjustMode As BackgroundAdjustModeKeys = BackgroundAdjustModeKeys.両方
    ''' <summary>
    ''' Application environment passed to the constructor; it supplies text resources, the wait
    ''' cursor and DPI scaling, and is set to Nothing on dispose.
    ''' </summary>
    Private _root As Root = Nothing
    Private _document As Document = Nothing
    ''' <summary>
    ''' Working copy of the source page that the user edits in this dialog; it stays Nothing if
    ''' dialog initialization fails, which RefreshUI allows for.
    ''' </summary>
    Private WithEvents _sdoActivePage As SdoPage = Nothing

    ''' <summary>
    '''計測レイヤキー
    ''' </summary>
    ''' <remarks></remarks>
    Private _measureLayerKey As Integer = -1

    ''' <summary>
    '''横 計測を行う為に選択されたシェイプキー
    ''' </summary>
    ''' <remarks></remarks>
    Private _xMeasureShapeKey As Integer = -1

    ''' <summary>
    '''縦 計測を行う為に選択されたシェイプキー
    ''' </summary>
    ''' <remarks></remarks>
    Private _yMeasureShapeKey As Integer = -1

    ''' <summary>
    '''基準点レイヤキー
    ''' </summary>
    ''' <remarks></remarks>
    Private _referensePointLayerKey As Integer = -2

    ''' <summary>
    '''基準点シェイプキー
    ''' </summary>
    ''' <remarks></remarks>
    Private _referensePointShapeKey As Integer = -1


    ''' <summary>
    '''倍率調整用の作業データ
    ''' </summary>
    ''' <remarks></remarks>
    Private _workBackgroundAdjustValue As New BackgroundAdjustValue(BackgroundAdjustModeKeys.両方)

#Region "Constructor"
    '-----------------------------------------------------------
    ' コンストラクタ
    '-----------------------------------------------------------
    '引　数  ：title    ウィンドウタイトル
    '        ：sdoSourcePage 編集元ページ
    '        ：root     アプリケーション環境
    '-----------------------------------------------------------
    Public Sub New(ByVal title As String, ByVal sdoSourcePage As Belnedex.DrawingObjects.SdoPage, ByVal root As Root, ByVal document As Document)
        InitializeComponent()

        ' The wait cursor goes on the main application window rather than this dialog, because the
        ' dialog is not yet shown while it is being built.
        root.MainWindow.Cursor = Cursors.WaitCursor

        _root = root
        AddHandler Load, AddressOf Me.this_Load
        AddHandler FormClosed, AddressOf Me.this_FormClosed

        _root.TextManager.InitializeWindow(Me)

        Dim toolItems As List(Of ToolStripItem)
        ' Everything below runs only when InitializeOfDialog succeeds; otherwise only the Load and
        ' FormClosed handlers and the window text setup have taken effect, and no working page
        ' exists.
        If Me.InitializeOfDialog(document) Then

            '2019.7.10 add -s
            _controlConfigKeyName = Me.Name

            Text = title

            _sourceSdoPage = sdoSourcePage
            ' The drawing root is built from the _document field rather than the document
            ' parameter, so that field must already be set when this line runs.
            _sdoRoot = CreateSdoRoot(_document)
            _sdoRoot.AutoScroll = True

            ' Edits happen on this new page, which is created on the dialog's root and filled by
            ' Import; the source page changes only when UpdatePage copies the result back.
            _sdoActivePage = New Belnedex.DrawingObjects.SdoPage(_sdoRoot)
            _sdoActivePage.Import(_sourceSdoPage)

            _sdoActivePage.GridVisible = _sourceSdoPage.GridVisible
            _sdoActivePage.OriginVisible = True
            _sdoActivePage.PaperVisible = False
            _sdoActivePage.EnvironmentColors.Background = Color.White

            ' Shapes on the two reserved capture layers get a locked size, so the imported picture
            ' or CAD background cannot be resized by dragging in the dialog.
            For Each shape As SdoShape In _sdoActivePage.Shapes
                Select Case shape.LayerKey
                    Case PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundPicture, PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD
                        shape.SizeLocked = True
                End Select
            Next

            ' Designer widths are converted through the environment DPI so the zoom and location
            ' status fields keep their proportions on scaled displays.
            _drawingZoomStatusLabel.Width = _root.GetEnvDpiPixel(_drawingZoomStatusLabel.Width)
            _drawingLocationStatusLabel.Width = _root.GetEnvDpiPixel(_drawingLocationStatusLabel.Width)

            ' This must run after _sdoActivePage exists, because the commands stored in the button
            ' Tags are bound to that page, and before the tool items are collected and wrapped
            ' below.
            SetCommandMenuAndToolButtons()

            toolItems = CommandBase.GetToolStripItems(Me)
            _commandToolStripItems = CommandBase.RecreateCommandToolStripItems(toolItems)

            CommandBase.RemoveUnnecessaryToolStripSeparator(toolItems)
            ' Click and combo-box selection events of the wrapped command items are all routed to
            ' the dialog's shared tool handlers.
            CommandBase.AddToolStripItemEventHandler(_commandToolStripItems, Nothing, AddressOf Me._toolButton_Click, AddressOf Me._toolComboBox_SelectedIndexChanged)

            ' The localized title replaces the title argument assigned earlier, so the caller's
            ' title is shown only when no text is looked up here.
            Text = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート)
            _backgroundAdjustGrid.Cols(0).Caption = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 11)
            _backgroundAdjustGrid.Cols(1).Caption = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 11)
            _backgroundAdjustGrid.Cols(2).Caption = _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, 12)

            ' These are resource indexes within the background-import screen text, read in the
            ' listed order to build the help text.
            Dim lengths As Integer() = {13, 14, 15, 16, 17, 18, 58, 59, 60, 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 71, 72}
            Dim text_ As String = ""



            For Each length As Integer In lengths
                ' A "|" inside a resource string becomes a line break, and the check below puts a
                ' newline between entries but none after the last. For example, index 13 gets a
                ' trailing newline, while 72, the last value, does not.
                text_ &= _root.TextManager.GetText(TextResourceKeys.画面_背景図のインポート, length).Replace("|", Environment.NewLine)
                If length <> lengths(lengths.Length - 1) Then
                    text_ &= Environment.NewLine
                End If
            Next

            HowToUseTextBox.Text = text_

            _opacityComboBox.Items.Clear()

            ' The loop adds 100%, 80%, 60%, 40% and 20%. Tracing it: i goes 100, 80, 60, 40, 20,
            ' and then 0, which is below 20 and exits before adding, so there are five items and
            ' index 0 selects 100%.
            Dim i As Integer = 100
            While True
                _opacityComboBox.Items.Add(i.ToString & "%")
                i -= 20
                If i < 20 Then
                    Exit While
                End If
            End While
            _opacityComboBox.SelectedIndex = 0

            _opacityLabel.Visible = False
            _opacityComboBox.Visible = False

            ' The width works out to the check box's right edge when the button sits at the
            ' panel's left edge. For example, with a button width of 80 and a check box at Left 90
            ' with width 100, the result is 80 + 10 + 100 = 190.
            _openCadFilePanel.Width = _openCadFileButton.Width + (_textExclusionCheckBox.Left - _openCadFileButton.Width) + _textExclusionCheckBox.Width
        End If

    End Sub
#End Region

#Region "Destructor"
    '-----------------------------------------------------------
    ' デストラクタ
    '-----------------------------------------------------------
    '-----------------------------------------------------------
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The dialog disposes only the working page it created; the source page and drawing root
        ' are just dereferenced, because the source page belongs to the caller.
        Try
            If Not _sdoActivePage Is Nothing Then
                _sdoActivePage.Dispose()
                _sdoActivePage = Nothing
            End If

            _sourceSdoPage = Nothing
            _sdoRoot = Nothing

            _root = Nothing

            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()
            End If
        Finally
            ' Base disposal sits in Finally, so the form's own resources are released even if page
            ' cleanup throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
#End Region

#Region "Property"
    '-----------------------------------------------------------
    ' Property() SdoPage
    '-----------------------------------------------------------
    ' 機能：編集中のページ
    '-----------------------------------------------------------
    Public ReadOnly Property SdoPage() As SdoPage
        Get
            ' Returns the dialog's working copy, not the source page passed to the constructor; it
            ' is Nothing after disposal or when initialization failed.
            Return _sdoActivePage
        End Get
    End Property
#End Region

#Region "Method"
    ''' <summary>
    ''' コマンドメニュー、ツールボタンメニューの設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetCommandMenuAndToolButtons()
        ' 共通コマンドの設定
        _undoToolButton.Tag = New UndoCommand(_root, _sdoActivePage, My.Resources.Edit_Undo)
        ' Every command here except ImportantPointCommand is constructed with _sdoActivePage, so
        ' undo, redo, delete, zoom and rotation act on the working copy and its history, not on
        ' the source page.
        _redoToolButton.Tag = New RedoCommand(_root, _sdoActivePage, My.Resources.Edit_Redo)
        _deleteToolButton.Tag = New DeleteCommand(_root, _sdoActivePage, My.Resources.DeleteRed)
        _zoomAllToolButton.Tag = New ZoomAllCommand(_root, _sdoActivePage, My.Resources.toolbox_zoomall)
        _zoomInToolButton.Tag = New ZoomInCommand(_root, _sdoActivePage, My.Resources.toolbox_zoomin)
        _zoomOutToolButton.Tag = New ZoomOutCommand(_root, _sdoActivePage, My.Resources.toolbox_zoomout)


        '2019.10.6 図面拡大範囲は図面選択ではなく図面属性で設定するため、ボタンを非活性に -s
        _drawingPaperSizeToolButton.Visible = False
        ' The separator is hidden together with the paper-size button so no stray divider is left
        ' on the toolbar.
        _beforePaperSizeToolStripSeparator.Visible = False
        '2019.10.6 図面拡大範囲は図面選択ではなく図面属性で設定するため、ボタンを非活性に -e


        _importantPointToolStripButton.Tag = New ImportantPointCommand(_root, My.Resources.icon_information)

        '2019.11.7 add -s
        '回転
        _rotateLeftToolStripButton.Tag = New RotationL90Shapes(_root, _sdoActivePage, My.Resources.toolbox_rotate_left)
        ' The left, right and free-angle rotation commands all operate on the working page.
        _rotateRightToolStripButton.Tag = New RotationR90Shapes(_root, _sdoActivePage, My.Resources.toolbox_rotate_right)
        _rotateAngleToolStripButton.Tag = New RotationShapesCommand(_root, _sdoActivePage, My.Resources.toolbox_rotate_angle)
        '2019.11.7 add -e



    End Sub

    '-----------------------------------------------------------
    ' AddHandlerOfSdo(前処理：なし
    '-----------------------------------------------------------
    '機　能  ：SDOのイベント処理を設定する
    '引　数  ：page          SDOページ
    '戻り値  ：
    '備　考  ：
    '-----------------------------------------------------------
    Private Sub AddHandlerOfSdo(ByVal page As Belnedex.DrawingObjects.SdoPage)
        ' The handler names refer to _sdoActivePage, but they are attached to whatever page is
        ' passed in. RemoveHandlerOfSdo must detach exactly this set, or the page keeps delivering
        ' events to this dialog.
        AddHandler page.ActivePageStatusChanged, AddressOf _sdoActivePage_ActivePageStatusChanged
        AddHandler page.ActiveLayerChanged, AddressOf _sdoActivePage_ActiveLayerChanged
        AddHandler page.ActiveRegionFindLayersChanged, AddressOf _sdoActivePage_ActiveRegionFindLayersChanged
        AddHandler page.ShapeSelected, AddressOf _sdoActivePage_ShapeSelected
        AddHandler page.ShapeAdding, AddressOf _sdoActivePage_ShapeAdding
        AddHandler page.ShapeAdded, AddressOf _sdoActivePage_ShapeAdded
        AddHandler page.ShapeDeleting, AddressOf _sdoActivePage_ShapeDeleting
        AddHandler page.ShapeDeleted, AddressOf _sdoActivePage_ShapeDeleted
        AddHandler page.ShapeEditHandleMoved, AddressOf _sdoActivePage_ShapeEditHandleMoved
        AddHandler page.ShapeMoved, AddressOf _sdoActivePage_ShapeMoved
        AddHandler page.MouseDoubleClick, AddressOf _sdoActivePage_MouseDoubleClick
        AddHandler page.MouseMove, AddressOf _sdoActivePage_MouseMove
        AddHandler page.ZoomChanged, AddressOf _sdoActivePage_ZoomChanged
        AddHandler page.ShowMessage, AddressOf _sdoActivePage_ShowMessage
        AddHandler page.MouseUp, AddressOf _sdoActivePage_MouseUp

        AddHandler page.WindowClientGotFocus, AddressOf _sdoActivePage_WindowClientGotFocus
        AddHandler page.WindowClientLostFocus, AddressOf _sdoActivePage_WindowClientLostFocus

        AddHandler page.OperationModeChange, AddressOf _sdoActivePage_OperationModeChange
    End Sub

    '-----------------------------------------------------------
    ' RemoveHandlerOfSdo(前処理：なし
    '-----------------------------------------------------------
    '機　能  ：SDOのイベント処理を解除する
    '引　数  ：page          SDOページ
    '戻り値  ：
    '備　考  ：
    '-----------------------------------------------------------
    Private Sub RemoveHandlerOfSdo(ByVal page As Belnedex.DrawingObjects.SdoPage)
        ' This mirrors AddHandlerOfSdo one for one; any event added there needs its matching
        ' removal here.
        RemoveHandler page.ActivePageStatusChanged, AddressOf _sdoActivePage_ActivePageStatusChanged
        RemoveHandler page.ActiveLayerChanged, AddressOf _sdoActivePage_ActiveLayerChanged
        RemoveHandler page.ActiveRegionFindLayersChanged, AddressOf _sdoActivePage_ActiveRegionFindLayersChanged
        RemoveHandler page.ShapeSelected, AddressOf _sdoActivePage_ShapeSelected
        RemoveHandler page.ShapeAdding, AddressOf _sdoActivePage_ShapeAdding
        RemoveHandler page.ShapeAdded, AddressOf _sdoActivePage_ShapeAdded
        RemoveHandler page.ShapeDeleting, AddressOf _sdoActivePage_ShapeDeleting
        RemoveHandler page.ShapeDeleted, AddressOf _sdoActivePage_ShapeDeleted
        RemoveHandler page.ShapeEditHandleMoved, AddressOf _sdoActivePage_ShapeEditHandleMoved
        RemoveHandler page.ShapeMoved, AddressOf _sdoActivePage_ShapeMoved
        RemoveHandler page.MouseDoubleClick, AddressOf _sdoActivePage_MouseDoubleClick
        RemoveHandler page.MouseMove, AddressOf _sdoActivePage_MouseMove
        RemoveHandler page.ZoomChanged, AddressOf _sdoActivePage_ZoomChanged
        RemoveHandler page.ShowMessage, AddressOf _sdoActivePage_ShowMessage
        RemoveHandler page.MouseUp, AddressOf _sdoActivePage_MouseUp

        RemoveHandler page.WindowClientGotFocus, AddressOf _sdoActivePage_WindowClientGotFocus
        RemoveHandler page.WindowClientLostFocus, AddressOf _sdoActivePage_WindowClientLostFocus

        RemoveHandler page.OperationModeChange, AddressOf _sdoActivePage_OperationModeChange
    End Sub

    ''' <summary>
    ''' ページの読み込み
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadPage()
        '--------------------------------------------------
        '不要なレイヤ、シェイプを削除
        '--------------------------------------------------
        For i As Integer = _sdoActivePage.Layers.Count - 1 To 0 Step -1
            ' The loop runs from the last index down, so RemoveAt(i) never shifts a layer that has
            ' not been visited yet. Background layers are made visible and editable. Every other
            ' layer loses its shapes, and is removed too unless its key is 0.
            Dim layer As SdoLayer = _sdoActivePage.Layers.ItemAt(i)
            If layer.Background Then
                layer.Visible = True
                layer.Enabled = True
            Else
                _sdoActivePage.Shapes.RemoveAll(layer.Key)
                If layer.Key <> 0 Then
                    _sdoActivePage.Layers.RemoveAt(i)
                End If
            End If
        Next
        ' Marking the cleaned copy as saved means UpdatePage ignores the removals above and reacts
        ' only to later edits.
        _sdoActivePage.Saved = True

        ' Attaching the page to the drawing panel is what makes it display inside this dialog.
        _sdoActivePage.OwnerContainer = _drawingPanel

    End Sub

    ''' <summary>
    ''' ページの更新
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdatePage()
        ' Nothing happens unless the working copy has changed since LoadPage or the previous
        ' update. One undo buffer collects the whole replacement, so a single undo on the source
        ' page reverses it.
        If Not _sdoActivePage.Saved Then


            _root.BeginWaitCursor()

            Dim undoBuffer As SdoUndoBuffer = _sourceSdoPage.UndoBuffers.Create
            Dim canZoomAll As Boolean = False




            '--------------------------------------------------
            '用紙情報の設定
            '--------------------------------------------------

            'リンクしているFloor
            Dim folorLinkedSdoPages As New List(Of SdoPage)
            ' At most one floor is matched because of Exit For, so the list holds zero or one
            ' page. If no floor owns the source page, its paper settings are left unchanged.
            For Each floor As Floor In _document.Floors
                If floor.Page Is _sourceSdoPage Then
                    folorLinkedSdoPages.Add(floor.Page)
                    Exit For
                End If
            Next

            For Each page As SdoPage In folorLinkedSdoPages
                If page.PaperKey <> _sdoActivePage.PaperKey Then
                    page.PaperKey = _sdoActivePage.PaperKey
                    canZoomAll = True
                End If

                If page.PaperOrientation <> _sdoActivePage.PaperOrientation Then
                    page.PaperOrientation = _sdoActivePage.PaperOrientation
                    canZoomAll = True
                End If

                ' The original size is compared only for a custom paper, after the paper key has
                ' already been copied from the working page above.
                If page.PaperKey = SdoPaperKeys.Original AndAlso page.PaperOriginalSize <> _sdoActivePage.PaperOriginalSize Then
                    page.PaperOriginalSize = _sdoActivePage.PaperOriginalSize
                    canZoomAll = True
                End If

                If page.PaperScale <> _sdoActivePage.PaperScale Then
                    page.PaperScale = _sdoActivePage.PaperScale
                    canZoomAll = True
                End If
            Next

            '--------------------------------------------------
            '元のシェイプを削除
            '--------------------------------------------------
            Dim updatedShapeKeys As New HashSet(Of Integer)
            ' The source shapes are walked from last to first. Background shapes missing from the
            ' copy are recorded as deletions, and the rest as edits with their keys remembered, so
            ' the later addition pass does not log them a second time.
            Dim sourceShape As SdoShape = _sourceSdoPage.Shapes.Last
            While Not sourceShape Is Nothing

                '図面のインポートでテキスト除外を行わない場合、Undoが正しく行われない
                If sourceShape.Layer.Background Then

                    If Not _sdoActivePage.Shapes.Contains(sourceShape.Key) Then
                        undoBuffer.AddShape(SdoUndoActionTypes.Delete, sourceShape.Key, False, False)
                    Else
                        undoBuffer.AddShape(SdoUndoActionTypes.Edit, sourceShape.Key, False, False)
                        updatedShapeKeys.Add(sourceShape.Key)
                    End If

                End If

                sourceShape = _sourceSdoPage.Shapes.Previous(sourceShape)
            End While


            ' The shapes are removed only after all undo entries above are recorded, because those
            ' entries are made from the shapes still on the source page.
            For Each layer As SdoLayer In _sourceSdoPage.Layers
                If layer.Background Then
                    _sourceSdoPage.Shapes.RemoveAll(layer.Key)
                End If
            Next

            '--------------------------------------------------
            'レイヤの削除
            '--------------------------------------------------
            Dim updatedLayerKeys As New HashSet(Of Integer)
            ' The index runs backwards so RemoveAt(i) is safe. Each background layer is logged as
            ' a deletion, or as an edit when the copy still has that key, and is then removed from
            ' the source page.
            For i As Integer = _sourceSdoPage.Layers.Count - 1 To 0 Step -1
                Dim layer As SdoLayer = _sourceSdoPage.Layers.ItemAt(i)

                If layer.Background Then
                    If Not _sdoActivePage.Layers.Contains(layer.Key) Then
                        undoBuffer.AddLayer(SdoUndoActionTypes.Delete, layer)
                    Else
                        undoBuffer.AddLayer(SdoUndoActionTypes.Edit, layer)
                        updatedLayerKeys.Add(layer.Key)
                    End If

                    _sourceSdoPage.Layers.RemoveAt(i)
                End If
            Next

            '--------------------------------------------------
            'レイヤの追加、更新
            '--------------------------------------------------
            For Each layer As SdoLayer In _sdoActivePage.Layers
                ' Layers whose OwnerData is -1 are never copied back. Because the background
                ' layers were just removed, a key that is still present on the source page belongs
                ' to a non-background layer, which is updated in place.
                If layer.OwnerData <> -1 Then


                    '図面インポートする際にcadのレイヤー名がタイトルに記されてしまうことが起こるため修正
                    If _sourceSdoPage.Layers.Contains(layer.Key) Then

                        ' 更新

                        _sourceSdoPage.Layers.Item(layer.Key).Import(layer)

                    Else

                        ' 追加

                        'レイヤのimport
                        Dim newLayer As SdoLayer = _sourceSdoPage.Layers.Add(layer.Key)
                        ' New layers arrive disabled, so the background cannot be selected on the
                        ' main page. Keys already logged as edits get no addition entry, which
                        ' avoids two undo records for the same layer.
                        newLayer.Import(layer)
                        newLayer.Enabled = False

                        ' アンドゥバッファに追加
                        If Not updatedLayerKeys.Contains(layer.Key) Then
                            undoBuffer.AddLayer(SdoUndoActionTypes.Add, newLayer)
                        End If

                    End If
                End If
            Next

            ' Both reserved capture layers are guaranteed to exist on the working page, using each
            ' key's name as the layer name.
            If Not _sdoActivePage.Layers.Contains(PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD) Then
                _sdoActivePage.Layers.Add(PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD, PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD.ToString)
            End If
            If Not _sdoActivePage.Layers.Contains(PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundPicture) Then
                _sdoActivePage.Layers.Add(PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundPicture, PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundPicture.ToString)
            End If

            '--------------------------------------------------
            '最前面のシェイプから順にシェイプを追加、更新
            '--------------------------------------------------

            Dim addedShapes As New SdoShapeList
            ' Shapes are copied from the front-most one backwards, keeping the same key, type and
            ' layer so that undo entries and later lookups by key still match.
            Dim targetShape As SdoShape = _sdoActivePage.Shapes.Last
            Dim targetRegion As SdoRectRegion = New SdoRectRegion(0, 0, _sdoActivePage.PaperWorldSize.Width, _sdoActivePage.PaperWorldSize.Height)


            Dim cs As Boolean = False

            While Not targetShape Is Nothing
                ' Shapes on layers whose OwnerData is -1 and display-sync points stay only in the
                ' dialog. CAD page shapes also go down this branch and are not copied to the
                ' source page.
                If targetShape.Layer.OwnerData <> -1 AndAlso targetShape.ShapeType <> SdoShapeTypes.図面間表示位置同期点 Then

                    If targetShape.ShapeType = SdoShapeTypes.CADページ Then
                        Dim p As Belnedex.CadDrawing.CadPageShape = CType(targetShape, Belnedex.CadDrawing.CadPageShape)
                    Else

                        If targetShape.LayerKey = PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD Then
                            ' Any copied shape on the CAD capture layer switches on grouping
                            ' below.
                            cs = True
                        End If
                        ' Add is given the original key, so a shape that was only edited returns
                        ' under the key that its edit entry refers to.
                        Dim newShape As SdoShape = _sourceSdoPage.Shapes.Add(targetShape.ShapeType, targetShape.Key, targetShape.LayerKey)


                        newShape.Import(targetShape)
                        addedShapes.Add(newShape)

                    End If
                End If

                targetShape = _sdoActivePage.Shapes.Previous(targetShape)
            End While

            If cs Then
                'グループ化
                Dim cg As SdoGroupShape = _sourceSdoPage.Shapes.AddGroup(addedShapes, -1)
                cg.LayerKey = PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD
                cg.GroupLocked = True
                cg.Refresh()
                ' Like the loop below, a shape that existed before gets no addition entry.
                For Each shape As SdoShape In addedShapes
                    If shape.ParentShapeKey = cg.Key AndAlso Not updatedShapeKeys.Contains(shape.Key) Then
                        undoBuffer.AddShape(SdoUndoActionTypes.Add, shape.Key, True, False)
                    End If
                Next
                ' The group's own addition entry is logged after its children's entries.
                undoBuffer.AddShape(SdoUndoActionTypes.Add, cg.Key, False, False)
            End If

            '-----------------------------------------------------
            '追加されたシェイプを最背面へ
            '-----------------------------------------------------
            'グループ化した場合、参照されない
            For Each shape As SdoShape In addedShapes
                ' Only shapes without a parent are reordered here. ZOrder(1) and a full Refresh
                ' are applied to each, and an addition entry is logged unless the key was already
                ' recorded as an edit.
                If shape.ParentShapeKey = -1 Then
                    shape.ZOrder(1)
                    shape.Refresh(True)

                    If Not updatedShapeKeys.Contains(shape.Key) Then
                        undoBuffer.AddShape(SdoUndoActionTypes.Add, shape.Key, True, False)
                    End If
                End If

            Next

            ' An empty buffer is not pushed, so an update that changed nothing leaves no empty
            ' undo step.
            If undoBuffer.Count <> 0 Then
                _sourceSdoPage.UndoBuffers.Add(undoBuffer)
            End If

            ' The source page is redrawn only when it is shown in a container. A change to any
            ' paper setting refits the view with ZoomAll, while otherwise a plain Draw is enough.
            If Not _document Is Nothing AndAlso Not _sourceSdoPage.OwnerContainer Is Nothing Then
                If canZoomAll Then
                    _sourceSdoPage.ZoomAll()
                Else
                    _sourceSdoPage.Draw()
                End If
            End If

            ' The source is flagged as modified, and the copy as saved, so a second call without
            ' further edits returns immediately.
            _sourceSdoPage.Saved = False

            _sdoActivePage.Saved = True

            _root.EndWaitCursor()
        End If
    End Sub

    ''' <summary>
    ''' 描画範囲に含まれるシェイプかどうか
    ''' </summary>
    ''' <param name="rectRegion"></param>
    ''' <param name="shape"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsRelatedToPrintRange(ByVal rectRegion As SdoRectRegion, ByVal shape As SdoShape) As Boolean

        ' Returns True as soon as one vertex falls inside the region. For example, with vertices
        ' (5,5) and (200,5) and a region from (0,0) to (100,100), the first vertex matches and the
        ' loop stops.
        Dim _isRelated As Boolean = False

        ' The vertices are cloned so that adding the pin below does not change the shape itself. A
        ' shape with no vertices is tested by its pin point alone.
        Dim _checkPointColl As SdoPointCollection = shape.Vertexes.Clone

        '点が存在しないシェイプについて描画エリアに無条件で重なるよう修正
        If _checkPointColl.Count = 0 Then
            _checkPointColl.Add(shape.Pin)
        End If

        For Each point As SdoPoint In _checkPointColl.Item

            If SdoTools.PointInRect(rectRegion, point) Then
                _isRelated = True
                Exit For
            End If
        Next

        Return _isRelated

    End Function

    '-----------------------------------------------------------
    ' CancelPage(前処理：なし
    '-----------------------------------------------------------
    '機　能  ：実体ページへの変更適用をキャンセル
    '引　数  ：
    '戻り値  ：
    '備　考  ：
    '-----------------------------------------------------------
    Private Sub CancelPage()
        Dim page As SdoPage = _sdoActivePage

    End Sub

    ''' <summary>
    ''' 各種UIの更新
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshUI()
        ' Opening files and saving are allowed only while a working page exists and no drawing
        ' operation is in progress, that is, when the operation mode is None. The CAD and save
        ' buttons copy this same state.
        _openBackgroundFileButton.Enabled = _sdoActivePage IsNot Nothing AndAlso _sdoActivePage.OperationMode = Belnedex.DrawingObjects.SdoOperationModes.None
        _openCadFileButton.Enabled = _openBackgroundFileButton.Enabled

        _saveCloseButton.Enabled = _openCadFileButton.Enabled

        CommandBase.RefreshToolStripItems(_commandToolStripItems)

        ' The adjustment controls are refreshed from the working adjustment values, not from
        ' _backGroundAdjustMode.
        RefreshBackgroundAdjustUI(_workBackgroundAdjustValue)

    End Sub

    ''' <summary>
    ''' ステータスバーへの表示
    ''' </summary>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Private Sub ShowStatusLabel(ByVal text As String)
        _mainStatusLabel.Text = text
        ' Refresh repaints the strip immediately, so the message shows even while a long
        ' synchronous task keeps the message loop busy.
        _statusStrip.Refresh()
    End Sub

#End Region

End Class
End Namespace

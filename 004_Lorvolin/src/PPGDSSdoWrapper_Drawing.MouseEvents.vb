' Turns mouse events on the active drawing page into edits, choosing the behaviour by the
' wrapper's current action mode (_sdoWrapperActionMode). In Normal mode a double-click edits a
' tube or jumps to a riser's connected floor. A right-button press in Normal mode rotates HRBox
' images or opens the context menu. The input modes read a click as a hit-test on one layer and
' shape type, apply the edit to the tagged model object, and then run the refresh routines before
' Draw. A right click generally sets SdoWrapperActionMode back to Normal, and the events
' themselves share no state apart from the page, its selection and the mode field.
Option Strict Off
Option Explicit On

Imports Belnedex
Imports Belnedex.Utilities
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PpgGlobalModule
Imports Lorvolin.DialogObjects
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports Lorvolin.PpgDataModule
Imports Lorvolin.PpgProcessorModule
Imports C1.Win.TreeView

Partial Public Class PPGDSSdoWrapper_Drawing
    Inherits PPGDSSdoWrapper

#Region "_sdoActivePage (Page events)"

    ''' <summary>
    ''' Acts only when exactly one shape is selected. A polyline opens the tubing-length edit. A
    ''' group tagged Riser switches to the floor its riser connects to and centers the view on the
    ''' counterpart riser. Any other single shape calls ShowProperty(Nothing).
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_MouseDoubleClick(ByVal sender As Object, ByVal e As SdoMouseEventArgs) Handles _sdoActivePage.MouseDoubleClick

        If Me._sdoActivePage.Selection.Count <> 1 Then Exit Sub

        Dim shp As SdoShape = Me._sdoActivePage.Selection.ItemAt(0)
        If shp.ShapeType = SdoShapeTypes.ポリライン Then
            Me.EditTubingLength(shp)
            Exit Sub
        ElseIf shp.ShapeType = SdoShapeTypes.グループ AndAlso
            TypeOf shp.Tag Is Riser Then
            Dim sourceRiser As Riser = CType(shp.Tag, Riser)
            ' BeginUpdate and the EndUpdate below bracket the tab switch, zoom change and scroll,
            ' so the tab control is updated once rather than at each step.
            Me._activeSystem.FloorTabControl.BeginUpdate()

            ' Kept before the tab switch so that the source floor's zoom and selection can still
            ' be reached after the active page has changed.
            Dim sourceFloormap As SdoPage = sourceRiser.Floor.Page
            Me._activeSystem.SetActiveFloorTab(sourceRiser.ConnectedFloor)
            '標準表示倍率に統一されていない場合は統一
            If Me._sdoActivePage.Zoom <> sourceFloormap.Zoom Then
                Me._sdoActivePage.SetZoom(sourceFloormap.Zoom)
            End If
            ' Scrolls to the rectangle of the riser at the other end of the link, not to the one
            ' that was double-clicked.
            Me._sdoActivePage.CenterVisible(CType(sourceRiser.ConnectedRiser.Shape, SdoShape).RectRegion)
            Me._sdoActivePage.Selection.Clear()
            Me._sdoActivePage.Draw()
            Me._activeSystem.FloorTabControl.EndUpdate()
            sourceFloormap.Selection.Clear()
            Exit Sub
        End If

        ShowProperty(Nothing)
    End Sub

    ''' <summary>
    ''' Handles button presses. In Normal mode a left press does nothing here, and a right press
    ''' rotates HRBoxes or shows the context menu. In diameter-input mode the press picks a tube or
    ''' leaves the mode. In branch-selection mode the press closes the branch box.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _sdoActivePage.MouseDown

        Select Case Me._sdoWrapperActionMode
            Case SdoWrapperActionModeKeys.Normal 'Normal
                Select Case e.Button
                    Case System.Windows.Forms.MouseButtons.Left
                        Select Case Me._sdoActivePage.ActionMode
                            Case SdoActionModes.選択
                            Case SdoActionModes.選択
                        End Select

                    Case System.Windows.Forms.MouseButtons.Right
                        ' Becomes True only when HRBox support is on, the selection is not empty,
                        ' and every selected shape is an image tagged HRBox. The check counts tags
                        ' and compares no model data. Example: three shapes selected, two of them
                        ' HRBoxes, gives a count of 2 against 3, so the value stays False and the
                        ' context-menu path runs.
                        Dim sameHRBoxCount As Boolean = False
                        If Me._root.HRBoxSupported Then
                            '同じ機種の熱交換器BOXが選択されているかどうかをチェック
                            If Me._sdoActivePage.Selection.Count <> 0 Then
                                Dim selectBoxCount As Integer = 0
                                For Each shape As SdoShape In Me._sdoActivePage.Selection
                                    If shape.ShapeType = SdoShapeTypes.イメージ AndAlso
                                        TypeOf shape.Tag Is HRBox Then
                                        selectBoxCount += 1
                                    End If
                                Next
                                '選択されている機種がすべて同じ機種。
                                If selectBoxCount = Me._sdoActivePage.Selection.Count Then
                                    sameHRBoxCount = True
                                End If
                            End If

                            ' Rotates each HRBox image and then refreshes connections before the
                            ' information layer and the full error check, so both of those see the
                            ' rotated boxes. The page is redrawn last.
                            If sameHRBoxCount Then
                                For Each shp As SdoShape In Me._sdoActivePage.Selection
                                    If shp.ShapeType = SdoShapeTypes.イメージ AndAlso
                                       TypeOf shp.Tag Is HRBox Then
                                        Me.RotateHRBox(CType(shp, SdoImageShape))
                                    End If
                                Next
                                Me._activeSystem.Connection.RefreshConnections()
                                Me._activeSystem.Drawing.RefreshInformationLayer(SdoWrapperActionModeKeys.Normal)
                                Me._activeSystem.ErrorCheck(ErrorCheckRangeKeys.All)
                                Me._sdoActivePage.Draw()
                            End If
                        End If

                        '熱交換器BOXを回転した場合はコンテキストメニューを表示しない。
                        If sameHRBoxCount Then Exit Sub

                        ' Opens the context menu only while the page has no operation in progress
                        ' and no action mode set.
                        If Me._sdoActivePage.OperationMode = SdoOperationModes.None And
                           Me._sdoActivePage.ActionMode = SdoActionModes.None Then
                            '左クリックしながら他の入力オブジェクトを選択すると、右クリックが発生し
                            '制御配線を引き込み中に右クリックを行うとエラーが発生する為、それを未然に防ぐ
                            If (System.Windows.Forms.Control.MouseButtons And System.Windows.Forms.MouseButtons.Left) <> 0 Then Exit Sub
                            OnShowContextMenu(sender, e)
                        End If
                End Select

                Exit Sub
            ' Diameter input needs RenewalSupported. tubeShape only supplies the layer key and
            ' shape type for the hit-test. It is the shape being edited, taken from _pictBox.Tag,
            ' whose colour is reset and whose input box and UserInterface layer shapes are
            ' removed, or else the first Tube-tagged shape on the page.
            Case SdoWrapperActionModeKeys.配管径入力
                If Not Me._root.RenewalSupported Then Exit Sub
                Dim tubeShape As SdoShape = Nothing
                If (Me._pictBox IsNot Nothing) AndAlso
                    (Me._pictBox.Tag IsNot Nothing) Then
                    tubeShape = CType(Me._pictBox.Tag, SdoShape)
                    tubeShape.LineColor = Me._normalLineColor
                    '背景を消す
                    RemoveShapesByLayerKey(Me._sdoActivePage, ReservedLayerKeys.UserInterface)
                    Me._pictBox.Hide()
                Else

                    For Each sdoShp As SdoShape In Me._sdoActivePage.Shapes
                        If TypeOf sdoShp.Tag Is Tube Then
                            tubeShape = sdoShp
                            Exit For
                        End If
                    Next

                End If
                '左クリック
                If e.Button = System.Windows.Forms.MouseButtons.Left Then
                    ' With no tube on the page there is nothing to hit-test against, so the mode
                    ' stays as it is.
                    If tubeShape Is Nothing Then Exit Sub
                    '配管を選択した時だけ直径の入力を行う
                    Dim selectshape As SdoShape = Me.SearchSdoShapeEx(Me._sdoActivePage, Me._sdo.ActivePage.ScreenDevice.GetWorldPoint(e.Location), CType(tubeShape.LayerKey, ReservedLayerKeys), tubeShape.ShapeType, Nothing)
                    If (selectshape IsNot Nothing) AndAlso (TypeOf selectshape.Tag Is Tube) Then
                        If (Me._sdoWrapperActionMode = SdoWrapperActionModeKeys.配管径入力) Then Me.EditTubingDiameter(selectshape)
                    Else
                        ' A left click off any tube ends the mode, and so does any other button.
                        Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                    End If
                Else
                    Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                End If
                '配管や室内機から外に設定を出すと、再表示する
                Me._activeSystem.TubeJudgement()
                Me._activeSystem.Drawing.RefreshInformationLayer(SdoWrapperActionModeKeys.Normal)
                Me._sdoActivePage.Draw()

                Exit Sub
            ' When RenewalSupported is set, any press hides the branch box if it is shown and
            ' returns to Normal. Otherwise the press is ignored.
            Case SdoWrapperActionModeKeys.分岐管選択
                If Me._root.RenewalSupported Then

                    If (Me._selectBranchBox IsNot Nothing) AndAlso (Me._selectBranchBox.Visible) Then Me._selectBranchBox.Hide()
                    Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal

                End If
        End Select

    End Sub

    ''' <summary>
    ''' Handles button releases for the input modes. Each case works in world coordinates from the
    ''' page's screen device and ends with Exit Sub, so no code after the Select runs.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _sdoActivePage.MouseUp

        Dim sdoDevices As SdoDevice = Me._sdo.ActivePage.ScreenDevice
        Dim pnt As SdoPoint = sdoDevices.GetWorldPoint(e.Location)

        Select Case Me._sdoWrapperActionMode
            ' A left click toggles a ball valve or gas-pipe valve kit on the tube under the
            ' snapped point, and any other button returns to Normal. Both paths clear the
            ' selection and redraw.
            Case SdoWrapperActionModeKeys.ボールバルブ入力, SdoWrapperActionModeKeys.ガス管弁キット入力
                If e.Button = System.Windows.Forms.MouseButtons.Left Then
                    Dim m As SdoPoint = Me._sdoActivePage.ScreenDevice.GetWorldPoint(e.Location)
                    ' Plan tubes lie anywhere, off the schematic's 10-unit grid, so the click is
                    ' moved onto the first tube of the page within the page's point margin of it
                    ' (it stays where it is when none is) before the hit-test.
                    Dim n As SdoPoint = m
                    For Each tubeShape As SdoShape In Me._sdoActivePage.Shapes
                        If (TypeOf tubeShape.Tag Is Tube) AndAlso tubeShape.SearchPointOnLine(m, n) Then Exit For
                    Next
                    '配管上にあるかどうかをチェック
                    Dim blnSelect As Boolean = False
                    ' Hit-tests the snapped point against refrigerant-tubing polylines only.
                    Dim selectedShape As SdoShape = Me.SearchSdoShapeEx(Me._sdoActivePage, n, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.ポリライン, Nothing)
                    Dim rfTube As Tube = Nothing
                    ' A ball valve may go on any tube. A valve kit needs the tube's first OutItem
                    ' to be an IndoorUnit. Example: a tube with no OutItems is rejected and the
                    ' warning below is shown.
                    If (selectedShape IsNot Nothing) AndAlso (TypeOf selectedShape.Tag Is Tube) Then
                        rfTube = CType(selectedShape.Tag, Tube)
                        If (Me._sdoWrapperActionMode = SdoWrapperActionModeKeys.ボールバルブ入力) Then
                            blnSelect = True
                        ElseIf 0 < rfTube.OutItems.Count Then
                            If TypeOf rfTube.OutItems(0) Is IndoorUnit Then blnSelect = True
                        End If
                    End If
                    If blnSelect Then
                        ' The position index from PointOnSdoPolyline is stored only when a valve
                        ' is added. On removal the index is reset to 0.
                        Dim intPosIndex As Integer = PointOnSdoPolyline(n, selectedShape, False)
                        rfTube = CType(selectedShape.Tag, Tube)
                        ' Each case is a toggle. Clicking a tube that already has the valve clears
                        ' the flag, the index and the master. Clicking a tube without one sets the
                        ' flag and index and leaves the master unset.
                        Select Case Me._sdoWrapperActionMode
                            Case SdoWrapperActionModeKeys.ボールバルブ入力
                                If rfTube.BallValveConnected Then
                                    rfTube.BallValveConnected = False
                                    rfTube.BallValvePosIndex = 0
                                    rfTube.BallValveMaster = Nothing
                                Else
                                    rfTube.BallValveConnected = True
                                    rfTube.BallValvePosIndex = intPosIndex
                                End If
                            Case SdoWrapperActionModeKeys.ガス管弁キット入力
                                If rfTube.RAPValveConnected Then
                                    rfTube.RAPValveConnected = False
                                    rfTube.RAPValvePosIndex = 0
                                    rfTube.RAPValveMaster = Nothing
                                Else
                                    rfTube.RAPValveConnected = True
                                    rfTube.RAPValvePosIndex = intPosIndex
                                End If
                            Case SdoWrapperActionModeKeys.EEEバルブ入力
                                If rfTube.EEEValveConnected Then
                                    rfTube.EEEValveConnected = False
                                    rfTube.EEEValvePosIndex = 0
                                    rfTube.EEEValveMaster = Nothing
                                Else
                                    rfTube.EEEValveConnected = True
                                    rfTube.EEEValvePosIndex = intPosIndex
                                End If
                        End Select

                        ' Accessories are generated again after the tube flags change, so the
                        ' drawing matches the toggled state.
                        Me._activeSystem.Drawing.GenerateTubingAccessories()
                        'バグ_1157の対応のため追加 2013/5/2 ピッキングさせない。
                        If CType(rfTube.Shape, SdoShape) IsNot Nothing Then
                            If Me._sdoActivePage.Selection.Contains(CType(rfTube.Shape, SdoShape)) Then _
                            Me._sdoActivePage.Selection.Remove(CType(rfTube.Shape, SdoShape))
                        End If
                        ' These refresh flags are raised just before AfterEditProcedure is called,
                        ' and the joint list and redraw follow it.
                        Me._refreshModelName = True

                        '▼Ver2.0.0.9　グローバル要件改造
                        Me._refreshErrorList = True
                        Me._refreshGenerateAccessories = True
                        '▲Ver2.0.0.9　グローバル要件改造

                        Me.AfterEditProcedure(False, Nothing, Nothing)
                        Me._root.MainWindow.UpdateJointList()
                        Me._sdoActivePage.Draw()
                    Else
                        ' Builds the warning from the object name of the current mode, inserted
                        ' into a formatted resource text.
                        Dim txt As String = ""
                        Select Case Me._sdoWrapperActionMode

                            Case SdoWrapperActionModeKeys.ガス管弁キット入力
                                txt = Me._root.TextManager.GetText(TextResourceKeys.オブジェクト_ガス管弁キット)
                            Case SdoWrapperActionModeKeys.ボールバルブ入力
                                txt = Me._root.TextManager.GetText(TextResourceKeys.オブジェクト_ボールバルブ)

                                '▼EEEバルブ対応(2012/02/01)
                            Case SdoWrapperActionModeKeys.EEEバルブ入力
                                txt = Me._root.TextManager.GetText(TextResourceKeys.オブジェクト_EEEバルブ)
                                '▲EEEバルブ対応(2012/02/01)
                        End Select
                        ' A rejected kit click on a tube whose kit flag is set clears that flag
                        ' and generates the accessories again.
                        If (rfTube IsNot Nothing) AndAlso (Me._sdoWrapperActionMode = SdoWrapperActionModeKeys.ガス管弁キット入力) AndAlso (rfTube.RAPValveConnected) Then
                            rfTube.RAPValveConnected = False
                            Me._activeSystem.Drawing.GenerateTubingAccessories()
                        End If
                        txt = Me._root.TextManager.GetFormattedText(5012, New String() {txt})
                        System.Windows.Forms.MessageBox.Show(txt, System.Windows.Forms.Application.ProductName,
                        System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                    End If
                Else
                    Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                End If
                ' Reached on every path of the valve modes, so no shape stays selected after a
                ' click.
                Me._sdoActivePage.Selection.Clear()
                Me._sdoActivePage.Draw()
                Exit Sub
            ' Link input: a left click either creates a link system from an outdoor unit or
            ' selects an existing link line, and a right click leaves the mode. This case does not
            ' redraw.
            Case SdoWrapperActionModeKeys.リンク入力
                Select Case e.Button
                    Case System.Windows.Forms.MouseButtons.Left
                        Dim m As SdoPoint = Me._sdoActivePage.ScreenDevice.GetWorldPoint(e.Location)
                        ' Snaps the click to the nearest multiple of 10 using Math.Round's default
                        ' round-half-to-even. Example: (123, 87) becomes (120, 90), and 125
                        ' becomes 120 because 12.5 rounds to 12.
                        Dim n As New SdoPoint(Math.Round(m.X / 10) * 10, Math.Round(m.Y / 10) * 10)
                        ' The result codes are: 0 means nothing was hit. 1 means an outdoor unit
                        ' was hit while at most one link exists. 2 means an outdoor unit was hit
                        ' with two or more links. 3 means a link line was hit. A click that would
                        ' give 2 becomes 3 when it also lies on a link line.
                        Dim result As Integer = 0
                        Dim resultLinkSystem As SdoShape = Nothing
                        Dim resultControlWiring As SdoShape = Me.SearchSdoShapeEx(Me._sdoActivePage, n, ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                        If (resultControlWiring IsNot Nothing) _
                            AndAlso (TypeOf resultControlWiring.Tag Is OutdoorUnit) Then
                            '制御配線で囲まれている場合
                            If Me._activeSystem.LinkSystems.Count <= 1 Then
                                'リンク出力が最大数まで設定する
                                result = 1
                            Else
                                result = 2
                            End If
                        End If
                        If (result = 0 Or result = 2) Then
                            'リンク系統の線上をクリックした場合
                            resultLinkSystem = Me.SearchSdoShapeEx(Me._sdoActivePage, n, ReservedLayerKeys.ControlWiring, SdoShapeTypes.直角ポリライン, Nothing)
                            If (resultLinkSystem IsNot Nothing) _
                                AndAlso (TypeOf resultLinkSystem.Tag Is LinkSystem) Then
                                result = 3
                            End If
                        End If
                        '分岐毎の処理
                        Select Case result
                            Case 1
                                'ダイアログのインスタンス生成
                                Using linkDialog As New LinkSettingDialog(Me._root)
                                ' With a link already present, the radio button for its direction
                                ' is disabled, so the new link takes the other side. Example: an
                                ' existing Left link disables the left radio button.
                                If Me._activeSystem.LinkSystems.Count > 0 Then
                                    If Me._activeSystem.LinkSystems.ItemAt(0).Direction = LinkSystem.DirectionKeys.Left Then
                                        linkDialog.dirLeftRadioButton.Enabled = False
                                    Else
                                        linkDialog.dirRightRadioButton.Enabled = False
                                    End If
                                End If

                                If (linkDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                                    ' OK with no system chosen adds nothing. The Using block still
                                    ' disposes the dialog on this early exit.
                                    If linkDialog.systemComboBox.SelectedItem Is Nothing Then Exit Sub

                                    ' resultControlWiring cannot be Nothing here, because result 1
                                    ' needs an outdoor unit hit. Its pin anchors the new
                                    ' right-angle polyline built by RefreshLinkSystemShape.
                                    Dim newLinkSystem As LinkSystem = Me._activeSystem.LinkSystems.Add
                                    newLinkSystem.Direction = If(linkDialog.dirLeftRadioButton.Checked = True, LinkSystem.DirectionKeys.Left, LinkSystem.DirectionKeys.Right)
                                    newLinkSystem.TubingSystem = CType(linkDialog.systemComboBox.SelectedItem, TubingSystem)

                                    Dim polyline As SdoPolylineShape = Me._sdoActivePage.Shapes.AddRightAnglePolylineShape()
                                    Me.RefreshLinkSystemShape(newLinkSystem, polyline, resultControlWiring.Pin)
                                    'リンク出力番号を振る
                                    Me._root.ActiveDocument.RefreshLinkSystemNumbers()
                                    '▼2016/10/06 追加
                                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                        Me._root.ActiveDocument.RefreshSystemAddress()
                                    End If
                                    '▲2016/10/06 追加

                                    Me.AfterEditProcedure(False, Nothing, Nothing)
                                    Me._sdoActivePage.Draw()
                                End If
                                End Using

                            Case 2
                                System.Windows.Forms.MessageBox.Show(
                                    Me._root.TextManager.GetText(TextResourceKeys.全般, 13),
                                    System.Windows.Forms.Application.ProductName,
                                    System.Windows.Forms.MessageBoxButtons.OK,
                                    System.Windows.Forms.MessageBoxIcon.Warning
                                )
                            ' Makes the clicked link line the only selection and shows its
                            ' properties.
                            Case 3
                                Me._sdoActivePage.Selection.Clear()
                                Me._sdoActivePage.Selection.Add(resultLinkSystem)

                                Me.ShowProperty(resultLinkSystem)
                        End Select

                    Case System.Windows.Forms.MouseButtons.Right
                        Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                End Select
                Exit Sub
            ' Tubing length and elevation input share one hit-test. The reference shape comes from
            ' _textBox.Tag, or else from the first Tube-tagged shape on the page, and only its
            ' layer and shape type are used. A hit result is not checked again for a Tube tag.
            Case SdoWrapperActionModeKeys.配管長入力, SdoWrapperActionModeKeys.高低差入力
                Dim tubeShape As SdoShape = Nothing
                If (Me._textBox IsNot Nothing) AndAlso (Me._textBox.Tag IsNot Nothing) Then
                    tubeShape = CType(Me._textBox.Tag, SdoShape)
                Else

                    For Each sdoShap As SdoShape In Me._sdoActivePage.Shapes
                        If TypeOf sdoShap.Tag Is Tube Then
                            tubeShape = sdoShap
                            Exit For
                        End If
                    Next

                End If
                Select Case e.Button
                    Case System.Windows.Forms.MouseButtons.Left
                        If tubeShape IsNot Nothing Then
                            '配管のみ判別
                            Dim selectedShape As SdoShape = Me.SearchSdoShapeEx(Me._sdoActivePage, Me._sdo.ActivePage.ScreenDevice.GetWorldPoint(e.Location), CType(tubeShape.LayerKey, ReservedLayerKeys), tubeShape.ShapeType, Nothing)
                            ' The mode decides the action: length input edits tubing length, and
                            ' elevation input edits the indoor-unit elevation of the hit shape.
                            If (selectedShape IsNot Nothing) Then
                                If (Me._sdoWrapperActionMode = SdoWrapperActionModeKeys.配管長入力) Then
                                    '配管をクリックした場合は機種選択処理へ
                                    Me.EditTubingLength(selectedShape)
                                Else
                                    Me.EditIndoorUnitElevation(selectedShape)
                                End If
                            Else
                                '何もない所をクリックした場合は解除
                                If (Me._textBox IsNot Nothing) Then Me._textBox.Hide()
                                Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                            End If
                        End If
                    Case System.Windows.Forms.MouseButtons.Right
                        If (Me._textBox IsNot Nothing) Then Me._textBox.Hide()
                        Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                End Select
                ' Runs after every click in these two modes, including the ones that leave the
                ' mode.
                Me._activeSystem.Drawing.RefreshInformationLayer(SdoWrapperActionModeKeys.Normal)
                Me._sdoActivePage.Draw()
                Exit Sub
            Case SdoWrapperActionModeKeys.テキスト入力
                ' テキスト入力
                Select Case e.Button
                    Case System.Windows.Forms.MouseButtons.Left
                        ' Hit-tests free-text shapes only. A right click leaves text input.
                        Dim selectedShape As SdoShape = Me.SearchSdoShapeEx(Me._sdoActivePage, _
                                                                            Me._sdoActivePage.ScreenDevice.GetWorldPoint(e.Location), _
                                                                            ReservedLayerKeys.FreeText, _
                                                                            SdoShapeTypes.テキスト, _
                                                                            Nothing)
                        If selectedShape IsNot Nothing Then
                        End If
                    Case System.Windows.Forms.MouseButtons.Right
                        Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                End Select
                ' 消えてしまうので再描画
                Me._sdoActivePage.Draw()
                Exit Sub
            ' A left click with nothing selected, or any right click, returns to Normal and
            ' applies each layer's status again through SetlayerStatus, keyed by its
            ' ReservedLayerKeys value. A left click while shapes are selected keeps the
            ' print-range mode.
            Case SdoWrapperActionModeKeys.印刷範囲
                Select Case e.Button
                    Case System.Windows.Forms.MouseButtons.Left
                        If Me._sdoActivePage.Selection.Count = 0 Then
                            Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                            For Each layer In Me._sdoActivePage.Layers
                                Me.SetlayerStatus(CType(layer.Key, ReservedLayerKeys), layer)
                            Next
                        End If
                    Case System.Windows.Forms.MouseButtons.Right
                        Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                        For Each layer In Me._sdoActivePage.Layers
                            Me.SetlayerStatus(CType(layer.Key, ReservedLayerKeys), layer)
                        Next
                End Select
                Me._sdoActivePage.Draw()
                Exit Sub

                '▼海外EEEバルブ入力対応(2012/02/01)
            Case SdoWrapperActionModeKeys.EEEバルブ入力
                ' In EEE valve input mode a mouse release does nothing.
                Exit Sub
                '▲海外EEEバルブ入力対応(2012/02/01)
        End Select

    End Sub

    ''' <summary>
    ''' Forwards selection changes to OnShapeSelected with the original sender and arguments.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_ShapeSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles _sdoActivePage.ShapeSelected
        OnShapeSelected(sender, e)
    End Sub

#End Region

End Class

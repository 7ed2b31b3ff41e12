' Handles the main window's context-menu, toolbar and View-menu commands for the active system's
' drawing page: grouping control wiring, adding and removing tube bend points, editing tube
' length, diameter and indoor-unit elevation, rotating triple branches, switching input mode,
' arranging the side panels and running automatic tubing and wiring. Most popup and toolbar
' handlers forward to a main menu item with PerformClick, so each command's logic lives in one
' handler. Editing handlers share _activeSystem, _sdoActivePage and _sdoWrapper and follow one
' order: record undo data, change shapes, set refresh flags, call AfterEditProcedure, then redraw
' the page. RefreshClientAreaState rebuilds the panel layout from three View menu check states.
Imports System.ComponentModel
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DialogObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PpgGlobalModule

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

#Region "フィールド"

    'カレントのページ

#End Region

#Region "イベントハンドラ"

    '▽▽▽追加-START【GROUPING】
    Private Sub popupGroupingMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupGroupingMenuItem.Click
        ' Without an active system there is nothing to group, so the click does nothing;
        ' _sdoActivePage is assumed set whenever _activeSystem is.
        If _activeSystem IsNot Nothing Then
            _activeSystem.SetControlWiringGroupKey()
            ' Only the error-list refresh flag is raised before AfterEditProcedure, because
            ' changing group keys alters no geometry but can change which errors are reported.
            _sdoWrapper.SetRefreshFlg_ErrorList(True)
            _sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
            _sdoActivePage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the grouping handler: it clears the control-wiring group key and then runs the
    ''' same refresh, post-edit and redraw sequence.
    ''' </summary>
    Private Sub popupUnGroupingMenuItem_Click(sender As Object, e As EventArgs) Handles popupUnGroupingMenuItem.Click
        If _activeSystem IsNot Nothing Then
            _activeSystem.ResetControlWiringGroupKey()
            _sdoWrapper.SetRefreshFlg_ErrorList(True)
            _sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
            _sdoActivePage.Draw()
        End If
    End Sub
    '△△△追加-END
    Private Sub popupAddBendPointToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupAddBendPointToolStripMenuItem.Click
        Dim worldPoint As SdoPoint
        Dim position As SdoPoint
        Dim tubingShape As SdoShape
        Dim undoBuffer As SdoUndoBuffer

        ' The world point stored when the edit menu was last refreshed is used instead of the
        ' current mouse position, which may have moved onto the popup menu by now.
        worldPoint = _refreshEditMenuWorldPoint

        ' Only polylines on the refrigerant tubing layer are candidates; if no tube lies at the
        ' point, the handler does nothing.
        tubingShape = _sdoWrapper.SearchSdoShapeEx(_sdoActivePage, worldPoint, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.ポリライン, Nothing)
        If tubingShape IsNot Nothing Then
            ' Segments run from vertex i to i+1, so the loop stops at Count - 2; a tube with 3
            ' vertices has segments 0 and 1.
            For i As Integer = 0 To tubingShape.Vertexes.Count - 2
                position = SdoTools.GetPointNearDistanceLine(worldPoint.X, worldPoint.Y, tubingShape.Vertexes.Item(i), tubingShape.Vertexes.Item(i + 1))

                ' The first segment whose returned point lies within 30 world units of the click
                ' wins; for example, if the returned point is 10 units from the click on segment
                ' 0, the new vertex goes in at index 1, between vertices 0 and 1.
                If SdoTools.GetPointDistance(position, worldPoint) <= 30 Then
                    ' The active undo buffer is reused when there is one, so this edit joins the
                    ' current undo step; otherwise a new buffer is created.
                    undoBuffer = _sdoActivePage.UndoBuffers.ActiveItem
                    If undoBuffer Is Nothing Then
                        undoBuffer = _sdoActivePage.UndoBuffers.Add
                    End If

                    ' The Edit action is recorded before the vertex list changes, so undo brings
                    ' back the tube as it was before the insert.
                    Call undoBuffer.AddShape(SdoUndoActionTypes.Edit, tubingShape.Key, True, False)

                    tubingShape.Vertexes.Insert(i + 1, position)
                    tubingShape.Refresh()

                    _activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
                    _sdoActivePage.Draw()

                    ' Return ends the search after one vertex is inserted, so a single click never
                    ' adds more than one bend point.
                    Return
                End If
            Next
        End If
    End Sub

    Private Sub popupRemoveBendPointToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupRemoveBendPointToolStripMenuItem.Click
        Dim worldPoint As SdoPoint
        Dim tubingShape As SdoShape
        Dim undoBuffer As SdoUndoBuffer
        Dim nearDistance As Double
        Dim nearPointIndex As Integer

        worldPoint = _refreshEditMenuWorldPoint

        ' Uses the same stored point and the same layer and shape filter as the add handler, so
        ' both commands act on the same tube.
        tubingShape = _sdoWrapper.SearchSdoShapeEx(_sdoActivePage, worldPoint, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.ポリライン, Nothing)
        If tubingShape IsNot Nothing Then
            ' Start values for the search: any real distance is below MaxValue, and -1 marks that
            ' no vertex has been chosen yet.
            nearDistance = Double.MaxValue
            nearPointIndex = -1

            ' A two-point tube has no bend point, only its two ends, so the user gets a warning
            ' and nothing changes.
            If tubingShape.Vertexes.Count = 2 Then
                Dim message As String = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 38)
                MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' Only interior vertices are candidates; with 5 vertices the loop checks indices 1, 2
            ' and 3, so the tube's end points are never removed.
            For i As Integer = 1 To tubingShape.Vertexes.Count - 2
                Dim dist As Double = SdoTools.GetPointDistance(tubingShape.Vertexes.Item(i), worldPoint)
                ' Strict less-than keeps the lowest index when two bend points are equally distant
                ' from the click.
                If dist < nearDistance Then
                    nearDistance = dist
                    nearPointIndex = i

                End If
            Next

            undoBuffer = _sdoActivePage.UndoBuffers.ActiveItem
            If undoBuffer Is Nothing Then
                undoBuffer = _sdoActivePage.UndoBuffers.Add
            End If
            ' The Edit action is recorded before the removal so undo puts the vertex back.
            Call undoBuffer.AddShape(SdoUndoActionTypes.Edit, tubingShape.Key, True, False)

            tubingShape.Vertexes.Remove(nearPointIndex)

            tubingShape.Refresh()
            ' When the shape belongs to a Tube, its length is recalculated from the shorter path
            ' and its size text is flagged for reset.
            If tubingShape.Tag IsNot Nothing AndAlso TypeOf tubingShape.Tag Is Tube Then
                Dim targetTube As Tube = CType(tubingShape.Tag, Tube)
                targetTube.SizeTextResetFlg = True
                targetTube.RefreshLength()
            End If

            ' All refresh flags are raised here, not only the error list, because the tube's
            ' geometry and length changed.
            SdoWrapper.SetRefreshFlg_All(True)
            SdoWrapper.AfterEditProcedure(False, Nothing, Nothing)

            _sdoActivePage.Draw()
        End If
    End Sub

    Private Sub popupEditMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles popupEditMenuStrip.Opening
        'コンテキストメニュー表示直前にメニューアイテムの有効・無効の内容をグローバルコンテキストメニュー
        'と同一に設定する
        RefreshEditMenuEnabled()
    End Sub

    ''' <summary>
    ''' Popup edit commands forward to the matching Edit menu item, so enablement and behaviour stay
    ''' identical between the context menu and the main menu.
    ''' </summary>
    Private Sub popupCopyMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupCopyMenuItem.Click
        editCopyMenuItem.PerformClick()
    End Sub

    Private Sub popupCutMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupCutMenuItem.Click
        editCutMenuItem.PerformClick()
    End Sub

    Private Sub popupPasteMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupPasteMenuItem.Click
        editPasteMenuItem.PerformClick()
    End Sub

    Private Sub popupUndoMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupUndoMenuItem.Click
        editUndoMenuItem.PerformClick()
    End Sub

    Private Sub popupRedoMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupRedoMenuItem.Click
        editRedoMenuItem.PerformClick()
    End Sub

    Private Sub popupDeleteMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupDeleteMenuItem.Click
        editDeleteMenuItem.PerformClick()
    End Sub

    ' 選択したコメントの配管を削除する
    Private Sub popupDeleteTheCorrespondingPipeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popupDeleteTheCorrespondingPipeMenuItem.Click

        ' Runs only when the page allows deletion and the wrapper is in Normal action mode, so the
        ' command does nothing during another drawing operation.
        If _sdoActivePage.CanDelete() And _
            _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal Then

            ' The current cursor is saved and restored after the work, instead of forcing the
            ' default cursor back.
            Dim savedCursor As Cursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor

            ' Each selected text shape whose Comment belongs to a Tube removes that tube: first
            ' its connected objects, then its line shape from the page, then the Tube from the
            ' system's tube list.
            For Each shape As SdoShape In _sdoWrapper.ActivePage.Selection
                If shape.ShapeType = SdoShapeTypes.テキスト AndAlso TypeOf (CType(shape.Tag, Comment).OwnerObject) Is Tube Then
                    Dim ownerTube As Tube = CType(CType(shape.Tag, Comment).OwnerObject, Tube)

                    _sdoWrapper.RemoveLineWithConnectedObjects(ownerTube.Shape)
                    Call _sdoWrapper.ActivePage.Shapes.Remove(ownerTube.Shape, True)

                    Call _sdoWrapper.ActiveSystem.Tubes.Remove(ownerTube)
                End If
            Next

            ' The selection still holds the deleted comments, so it is cleared before the refresh
            ' and the menu-state update.
            _sdoWrapper.ActivePage.Selection.Clear()

            _sdoWrapper.SetRefreshFlg_All(True)
            ' Unlike the other handlers in this file, this call passes True as its first argument.
            _sdoWrapper.AfterEditProcedure(True, Nothing, Nothing)

            Call RefreshEditMenuEnabled()

            ' 再描画
            _sdoActivePage.Draw()

            Cursor.Current = savedCursor

        End If

    End Sub

    Private Sub popupPropertyMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupPropertyMenuItem.Click
        editPropertyMenuItem.PerformClick()
    End Sub

    Private Sub popupInputLineMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupInputLineMenuItem.Click
        ' The line-input command depends on drawing mode: editInputLineMenuItem when DrawingMode
        ' is 系統図, otherwise editInputFreeAngleLineMenuItem.
        Select Case _activeSystem.DrawingMode
            Case DrawingModeKeys.系統図
                editInputLineMenuItem.PerformClick()
            Case Else
                editInputFreeAngleLineMenuItem.PerformClick()
        End Select
    End Sub

    Private Sub popupInputLengthMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupInputLengthMenuItem.Click
        ' The first selected shape that is a tube, or a comment owned by a tube, gets its length
        ' edited; other shapes are skipped with Continue For, and Exit For stops after one edit.
        For Each selectedShape As SdoShape In _sdoActivePage.Selection
            If TypeOf selectedShape.Tag Is Tube Then
                Call _sdoWrapper.EditTubingLength(selectedShape)

            ElseIf TypeOf selectedShape.Tag Is Comment AndAlso
                    TypeOf CType(selectedShape.Tag, Comment).OwnerObject Is Tube Then
                Dim tubingShape As SdoShape = CType(CType(selectedShape.Tag, Comment).OwnerObject, Tube).Shape
                Call _sdoWrapper.EditTubingLength(tubingShape)

            Else
                Continue For
            End If

            Exit For
        Next
    End Sub

    Private Sub popupInputDiameter_Click(sender As Object, e As EventArgs) Handles popupInputDiameterMenuItem.Click
        ' Diameter input is available only when the root reports RenewalSupported; otherwise the
        ' click is ignored.
        If _root IsNot Nothing AndAlso _root.RenewalSupported Then
            ' If any tube in the system lacks an inbound or outbound connection, one warning is
            ' shown and the loop stops, but the diameter edit still goes ahead.
            For Each checkTube As Tube In _activeSystem.Tubes
                If checkTube.InItems.Count = 0 Or checkTube.OutItems.Count = 0 Then
                    MessageBox.Show("配管の接続が不完全の為正規サイズが表示できない場合があります。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit For
                End If
            Next

            ' Same choice as for length: the first tube, or comment owned by a tube, in the
            ' selection is edited and the rest are ignored.
            For Each selectedShape As SdoShape In _sdoActivePage.Selection
                If TypeOf selectedShape.Tag Is Tube Then
                    Call _sdoWrapper.EditTubingDiameter(selectedShape)

                ElseIf TypeOf selectedShape.Tag Is Comment AndAlso
                        TypeOf CType(selectedShape.Tag, Comment).OwnerObject Is Tube Then
                    Dim tubingShape As SdoShape = CType(CType(selectedShape.Tag, Comment).OwnerObject, Tube).Shape
                    Call _sdoWrapper.EditTubingDiameter(tubingShape)

                Else
                    Continue For
                End If

                Exit For
            Next
        End If
    End Sub

    Private Sub popupSelectBranch_Click(sender As Object, e As EventArgs) Handles popupSelectBranchMenuItem.Click
        If _root IsNot Nothing AndAlso _root.RenewalSupported Then
            ' Like diameter input, branch selection is offered only when RenewalSupported is set.
            _sdoWrapper.SelectBranchStart()
        End If
    End Sub

    Private Sub popupInputHeightMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles popupInputHeightMenuItem.Click
        ' Only the first selected indoor unit gets its elevation edited, even when several are
        ' selected.
        For Each shape As SdoShape In _sdoActivePage.Selection
            If TypeOf shape.Tag Is IndoorUnit Then
                Call _sdoWrapper.EditIndoorUnitElevation(shape)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' One handler serves all four rotate items; the sender decides the new Direction.
    ''' </summary>
    Private Sub popupRotateTripleMenuItem_Click(sender As Object, e As EventArgs) Handles popupRotateTripleLeftMenuItem.Click, popupRotateTripleTopMenuItem.Click, popupRotateTripleRightMenuItem.Click, popupRotateTripleBottomMenuItem.Click
        For Each shape As SdoShape In _sdoActivePage.Selection
            If TypeOf shape.Tag Is TripleBranch Then
                ' The pin is read before the old shape is removed so the new image can be placed
                ' at the same spot.
                Dim position As SdoPoint = shape.Pin
                Dim rotatedBranch As TripleBranch
                Dim undoBuffer As SdoUndoBuffer

                ' A fresh undo buffer always holds both the Delete of the old shape and the Add of
                ' the new one, so a single undo reverses the rotation.
                undoBuffer = _sdoActivePage.UndoBuffers.Add
                undoBuffer.AddShape(SdoUndoActionTypes.Delete, shape.Key, False, False)
                _sdoActivePage.Shapes.Remove(shape, True)
                _sdoActivePage.Selection.Remove(shape)

                ' The TripleBranch object is kept from the removed shape's Tag and reused; only
                ' its Direction and Shape change.
                rotatedBranch = CType(shape.Tag, TripleBranch)

                If sender Is popupRotateTripleLeftMenuItem Then
                    rotatedBranch.Direction = BranchDirectionKeys.Left
                ElseIf sender Is popupRotateTripleTopMenuItem Then
                    rotatedBranch.Direction = BranchDirectionKeys.Top
                ElseIf sender Is popupRotateTripleRightMenuItem Then
                    rotatedBranch.Direction = BranchDirectionKeys.Right
                ElseIf sender Is popupRotateTripleBottomMenuItem Then
                    rotatedBranch.Direction = BranchDirectionKeys.Bottom
                End If
                ' A new image shape is created on the accessories layer from the image key for the
                ' new direction, and the Tag is pointed back at the branch so later lookups from
                ' the shape find it.
                rotatedBranch.Shape = _sdoWrapper.SpgAddSdoImageShape(_sdoActivePage.Shapes, position, rotatedBranch.GetImageKey(), ObjectTypeKeys.トリプル, ReservedLayerKeys.Accessories)
                rotatedBranch.Shape.Tag = rotatedBranch
                undoBuffer.AddShape(SdoUndoActionTypes.Add, rotatedBranch.Shape.Key, False, False)

                _sdoWrapper.SetRefreshFlg_All(True)
                ' All refresh flags are raised except the branch flag, which is switched off for
                ' this post-edit pass.
                _sdoWrapper.SetRefreshFlg_Branch(False)
                _sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
                _sdoActivePage.Draw()

                RefreshEditMenuEnabled()

                MessageBox.Show(_root.TextManager.GetText(27402) & vbNewLine & _root.TextManager.GetText(27403), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Exit For stops after the first triple branch, so one click rotates one branch
                ' even if several are selected.
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Toolbar edit buttons forward to the Edit menu items in the same way as the popup items.
    ''' </summary>
    Private Sub editCopyToolButton_Click(sender As System.Object, e As System.EventArgs) Handles editCopyToolButton.Click
        editCopyMenuItem.PerformClick()
    End Sub

    Private Sub editCutToolButton_Click(sender As System.Object, e As System.EventArgs) Handles editCutToolButton.Click
        editCutMenuItem.PerformClick()
    End Sub

    Private Sub editPasteToolButton_Click(sender As System.Object, e As System.EventArgs) Handles editPasteToolButton.Click
        editPasteMenuItem.PerformClick()
    End Sub

    Private Sub editDeleteToolButton_Click(sender As System.Object, e As System.EventArgs) Handles editDeleteToolButton.Click
        editDeleteMenuItem.PerformClick()
    End Sub

    Private Sub editUndoToolButton_Click(sender As System.Object, e As System.EventArgs) Handles editUndoToolButton.Click
        editUndoMenuItem.PerformClick()
    End Sub

    Private Sub editRedoToolButton_Click(sender As System.Object, e As System.EventArgs) Handles editRedoToolButton.Click
        editRedoMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' One handler serves three mutually exclusive menu items; the clicked item is checked and the
    ''' others, together with their toolbar buttons, are unchecked.
    ''' </summary>
    Private Sub viewInputModeMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles viewRefrigerantTubingMenuItem.Click, viewControlWiringMenuItem.Click, viewPowerSupplyMenuItem.Click

        Dim menu As ToolStripMenuItem

        menu = CType(sender, ToolStripMenuItem)

        menu.Checked = True

        ' For refrigerant tubing the input mode depends on drawing mode: 系統図 uses 冷媒配管 with
        ' right-angle polylines, other modes use 冷媒配管_フリー with free polylines.
        If sender Is viewRefrigerantTubingMenuItem Then
            viewRefrigerantTubingToolButton.Checked = True
            viewControlWiringMenuItem.Checked = False
            viewPowerSupplyMenuItem.Checked = False
            viewControlWiringToolButton.Checked = False
            viewPowerSupplyWiringToolButton.Checked = False

            If _activeSystem IsNot Nothing Then
                Select Case _activeSystem.DrawingMode
                    Case DrawingModeKeys.系統図
                        ' 入力モードの変更
                        _sdoWrapper.InputMode = InputModeTypes.冷媒配管

                        ' The action mode changes only when the page is in the other polyline
                        ' mode, so an unrelated action mode in progress is left alone.
                        If _sdoWrapper.ActivePage IsNot Nothing AndAlso _
                           _sdoWrapper.ActivePage.ActionMode = SdoActionModes.ポリライン Then

                            _sdoWrapper.ActivePage.ActionMode = SdoActionModes.直角ポリライン
                        End If
                    Case Else
                        ' 入力モードの変更
                        _sdoWrapper.InputMode = InputModeTypes.冷媒配管_フリー

                        If _sdoWrapper.ActivePage IsNot Nothing AndAlso _
                           _sdoWrapper.ActivePage.ActionMode = SdoActionModes.直角ポリライン Then

                            _sdoWrapper.ActivePage.ActionMode = SdoActionModes.ポリライン
                        End If
                End Select
            Else
                ' 入力モードの変更
                _sdoWrapper.InputMode = InputModeTypes.冷媒配管

                If _sdoWrapper.ActivePage IsNot Nothing AndAlso _
                   _sdoWrapper.ActivePage.ActionMode = SdoActionModes.ポリライン Then

                    _sdoWrapper.ActivePage.ActionMode = SdoActionModes.直角ポリライン
                End If
            End If

        ElseIf sender Is viewControlWiringMenuItem Then
            viewRefrigerantTubingMenuItem.Checked = False
            viewPowerSupplyMenuItem.Checked = False
            viewRefrigerantTubingToolButton.Checked = False
            viewPowerSupplyWiringToolButton.Checked = False

            ' 入力モードの変更
            _sdoWrapper.InputMode = InputModeTypes.操作配線

            If _sdoWrapper.ActivePage IsNot Nothing AndAlso _
               _sdoWrapper.ActivePage.ActionMode = SdoActionModes.直角ポリライン Then

                _sdoWrapper.ActivePage.ActionMode = SdoActionModes.ポリライン
            End If

            'コア表示
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso _activeSystem IsNot Nothing Then
                _activeSystem.Drawing.RefreshControlWiringDecoration()
            End If

        ElseIf sender Is viewPowerSupplyMenuItem Then
            viewRefrigerantTubingMenuItem.Checked = False
            viewControlWiringMenuItem.Checked = False
            viewRefrigerantTubingToolButton.Checked = False
            viewControlWiringToolButton.Checked = False

            ' 入力モードの変更
            _sdoWrapper.InputMode = InputModeTypes.電源配線

            If _sdoWrapper.ActivePage IsNot Nothing AndAlso _
               _sdoWrapper.ActivePage.ActionMode = SdoActionModes.直角ポリライン Then

                _sdoWrapper.ActivePage.ActionMode = SdoActionModes.ポリライン
            End If
        End If

        If _activeSystem IsNot Nothing Then
            ' Unit function points are refreshed for the newly chosen input mode, so the points
            ' shown match the kind of line now being drawn.
            _activeSystem.Drawing.RefreshUnitFunctionPoints(_sdoWrapper.InputMode)
        End If
        If _sdoActivePage IsNot Nothing Then _sdoActivePage.Draw()
    End Sub

    Private Sub viewToolboxMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles viewToolboxMenuItem.Click
        ' Each View toggle flips its own check state and then rebuilds the whole layout from all
        ' three check states.
        viewToolboxMenuItem.Checked = Not viewToolboxMenuItem.Checked

        RefreshClientAreaState()
    End Sub

    Private Sub toolboxClosePanel_Click(sender As System.Object, e As System.EventArgs) Handles toolboxClosePanel.Click
        ' The panel's close button goes through the menu item so the check state and layout change
        ' in one place.
        viewToolboxMenuItem.PerformClick()
    End Sub

    Private Sub viewErrorListMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles viewErrorListMenuItem.Click
        viewErrorListMenuItem.Checked = Not viewErrorListMenuItem.Checked

        RefreshClientAreaState()
    End Sub

    Private Sub errorListClosePanel_Click(sender As System.Object, e As System.EventArgs) Handles errorListClosePanel.Click
        viewErrorListMenuItem.PerformClick()
    End Sub

    Private Sub viewInfoMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles viewInfoMenuItem.Click
        viewInfoMenuItem.Checked = Not viewInfoMenuItem.Checked

        RefreshClientAreaState()
    End Sub

    ''' <summary>
    ''' Both the View menu item and the hand-scroll toolbar button switch the page to hand
    ''' scrolling; without a page nothing happens.
    ''' </summary>
    Private Sub viewScrollMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles viewScrollMenuItem.Click, _handScrollToolStripButton.Click
        If _sdoActivePage IsNot Nothing Then
            _sdoActivePage.OperationMode = SdoOperationModes.HandScroll
        End If
    End Sub

    Private Sub renewalInfoMenuIten_Click(sender As Object, e As EventArgs) Handles RenewalInfoMenuItem.Click
        If _root IsNot Nothing AndAlso _root.RenewalSupported Then
            Dim renewalInfoDialog As New RenewalInfoDialog(_root)
            renewalInfoDialog.StartPosition = FormStartPosition.Manual
            ' The dialog is centred over the main window by hand because StartPosition is Manual;
            ' for a 1000-wide window and a 400-wide dialog, Left is the window's Left plus 300.
            renewalInfoDialog.Left = Left + (Width - renewalInfoDialog.Width) \ 2
            renewalInfoDialog.Top = Top + (Height - renewalInfoDialog.Height) \ 2
            renewalInfoDialog.Owner = Me
            ' Show with Owner set makes the dialog modeless while it stays tied to the main
            ' window.
            renewalInfoDialog.Show()
        End If
    End Sub

    Private Sub infoClosePanel_Click(sender As System.Object, e As System.EventArgs) Handles infoClosePanel.Click
        viewInfoMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' The layout is nested containers: mainSplitContainer holds the info area,
    ''' toolgraphSplitContainer the toolbox, and grapherrorSplitContainer the error list, and
    ''' graphPainPanel is moved to the innermost container that is shown.
    ''' </summary>
    Private Sub RefreshClientAreaState()
        ' When the info area is shown, the other containers go inside mainSplitContainer.Panel1;
        ' when it is hidden, they go into mainSplitContainer's own parent so they stay visible
        ' after it is hidden.
        If viewInfoMenuItem.Checked Then
            ' 情報領域表示

            If viewToolboxMenuItem.Checked Then
                ' ツールボックス表示

                toolgraphSplitContainer.Parent = mainSplitContainer.Panel1
                ' With the toolbox and error list both shown, the chain is toolbox container, then
                ' its Panel2, then the error-list container, then its Panel1, which holds the
                ' graph panel.
                If viewErrorListMenuItem.Checked Then
                    ' エラーリスト表示

                    ' GraphicPanelを子ウィンドウとしているので親を移し変えて
                    ' サイズも自動で調整されるようにする
                    graphPainPanel.Parent = grapherrorSplitContainer.Panel1
                    grapherrorSplitContainer.Parent = toolgraphSplitContainer.Panel2
                Else
                    ' エラーリストを表示していない場合

                    ' GraphicPanelを子ウィンドウとしているので親を移し変えて
                    ' サイズも自動で調整されるようにする
                    graphPainPanel.Parent = toolgraphSplitContainer.Panel2
                End If
            Else
                ' ツールボックスを表示していない場合

                If viewErrorListMenuItem.Checked Then
                    ' エラーリスト表示

                    ' GraphicPanelを子ウィンドウとしているので親を移し変えて
                    ' サイズも自動で調整されるようにする
                    graphPainPanel.Parent = grapherrorSplitContainer.Panel1
                    grapherrorSplitContainer.Parent = mainSplitContainer.Panel1
                Else
                    ' ツールボックス・エラーリストを表示していない

                    ' GraphicPanelを子ウィンドウとしているので親を移し変えて
                    ' サイズも自動で調整されるようにする
                    graphPainPanel.Parent = mainSplitContainer.Panel1
                End If
            End If
        Else
            ' 情報領域を表示していない場合

            If viewToolboxMenuItem.Checked Then
                ' ツールボックス表示

                toolgraphSplitContainer.Parent = mainSplitContainer.Parent
                ' Same arrangement as with the info area shown, but rooted in mainSplitContainer's
                ' parent.
                If viewErrorListMenuItem.Checked Then
                    ' エラーリスト表示

                    ' GraphicPanelを子ウィンドウとしているので親を移し変えて
                    ' サイズも自動で調整されるようにする
                    graphPainPanel.Parent = grapherrorSplitContainer.Panel1
                    grapherrorSplitContainer.Parent = toolgraphSplitContainer.Panel2
                Else
                    ' エラーリスト非表示

                    ' GraphicPanelを子ウィンドウとしているので親を移し変えて
                    ' サイズも自動で調整されるようにする
                    graphPainPanel.Parent = toolgraphSplitContainer.Panel2
                End If
            Else
                ' ツールボックスを表示していない場合

                If viewErrorListMenuItem.Checked Then
                    ' エラーリスト表示

                    ' GraphicPanelを子ウィンドウとしているので親を移し変えて
                    ' サイズも自動で調整されるようにする
                    graphPainPanel.Parent = grapherrorSplitContainer.Panel1
                    ' Example: info hidden, toolbox hidden, error list shown, so the error-list
                    ' container sits directly in mainSplitContainer's parent with the graph panel
                    ' in its Panel1.
                    grapherrorSplitContainer.Parent = mainSplitContainer.Parent
                Else
                    ' ToolBox・ErrorList表示していない状態

                    ' GraphicPanelを子ウィンドウとしているので親を移し変えて
                    ' サイズも自動で調整されるようにする
                    graphPainPanel.Parent = mainSplitContainer.Parent
                End If
            End If
        End If

        If TypeOf graphPainPanel.Parent Is SplitContainer Then
            graphPainPanel.BorderStyle = BorderStyle.Fixed3D
        Else
            graphPainPanel.BorderStyle = BorderStyle.None
        End If


        ' Hiding a container takes place only after the graph panel has been moved out of it, so
        ' the drawing area stays visible in every combination.
        mainSplitContainer.Visible = viewInfoMenuItem.Checked
        toolgraphSplitContainer.Visible = viewToolboxMenuItem.Checked
        grapherrorSplitContainer.Visible = viewErrorListMenuItem.Checked
    End Sub

    Private Sub viewInputModeToolButton_Click(sender As System.Object, e As System.EventArgs) Handles viewRefrigerantTubingToolButton.Click, viewControlWiringToolButton.Click, viewPowerSupplyWiringToolButton.Click
        ' The toolbar buttons go through the menu items so the sender seen by the menu handler is
        ' always one of the three menu items it compares against.
        If sender Is viewRefrigerantTubingToolButton Then
            viewRefrigerantTubingMenuItem.PerformClick()
        ElseIf sender Is viewControlWiringToolButton Then
            viewControlWiringMenuItem.PerformClick()
        Else
            viewPowerSupplyMenuItem.PerformClick()
        End If
    End Sub

    Private Sub toolAutoTubingMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles toolAutoTubingMenuItem.Click
        Dim message As String
        Dim tempoutdoorUnit As FixedOutdoorUnit

        message = ""

        ' Without an active system the command does nothing.
        If _activeSystem IsNot Nothing Then

            ' 室外機、室内機のチェックを行い、エラーなら処理しない
            If _activeSystem.OutdoorUnits.Count = 0 Then
                message = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 12)
            ElseIf _activeSystem.IndoorUnits.Count = 0 Then
                message = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 4)
            Else
                tempoutdoorUnit = _activeSystem.SetOutdoorUnit
                ' When no outdoor unit has been set, the master of the typical outdoor unit is
                ' used for the ice thermal storage check.
                If tempoutdoorUnit Is Nothing Then tempoutdoorUnit = _activeSystem.OutdoorUnits.Typical.Master
                If tempoutdoorUnit.NeedIceThermalUnits > 0 AndAlso _activeSystem.IceThermalStorageUnits.Count = 0 Then
                    message = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 5)
                End If
            End If

            If message.Length > 0 Then
                MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The confirmation text depends on the current input mode; both refrigerant modes
            ' share one text, and any other mode leaves only the closing question.
            Select Case _sdoWrapper.InputMode
                Case InputModeTypes.冷媒配管
                    message = _root.TextManager.GetText(27404) & vbNewLine & _root.TextManager.GetText(27405)
                Case InputModeTypes.操作配線
                    message = _root.TextManager.GetText(27412)
                Case InputModeTypes.電源配線
                    message = _root.TextManager.GetText(27413)
                Case InputModeTypes.冷媒配管_フリー
                    message = _root.TextManager.GetText(27404) & vbNewLine & _root.TextManager.GetText(27405)
            End Select

            message = message & vbNewLine & _root.TextManager.GetText(27408)

            ' Button2 is the default, so pressing Enter answers No and automatic routing runs only
            ' after an explicit Yes.
            If MessageBox.Show(message, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Call AutoTubing()
            End If
        End If
    End Sub

    Private Sub toolAutoTubingToolButton_Click(sender As System.Object, e As System.EventArgs) Handles toolAutoTubingToolButton.Click
        toolAutoTubingMenuItem.PerformClick()
    End Sub

    Private Sub AutoTubing()
        ' The wait cursor is set on the form and later reset to Default rather than to a saved
        ' cursor.
        Cursor = Cursors.WaitCursor

        Select Case _sdoWrapper.InputMode
            Case InputModeTypes.冷媒配管
                ' The current mode is saved because this branch switches the wrapper to control
                ' wiring partway through and must put the mode back afterwards.
                Dim inputMode As InputModeTypes
                inputMode = _sdoWrapper.InputMode

                ' 自動冷媒配管
                _sdoWrapper.InputMode = InputModeTypes.冷媒配管
                ' Tubes are laid out and connections refreshed before AfterEditProcedure, and only
                ' then does control wiring run, so the wiring is built on the new tubing.
                _activeSystem.AutoTubing()
                _activeSystem.Connection.RefreshConnections()
                _sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)

                ' 操作配線も更新
                _sdoWrapper.InputMode = InputModeTypes.操作配線
                ' A power wiring type is chosen automatically only in 国内 mode, when no type is set
                ' and no control or power wires exist, and only for the PAC_E形エスパシオ outdoor unit
                ' group.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso
                    (_activeSystem.PowerSupplyWiringType = PowerSupplyWiringTypeKeys.None And
                    _activeSystem.ControlWires.Count = 0 And
                    _activeSystem.PowerWires.Count = 0) AndAlso
                    _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_E形エスパシオ Then
                    _activeSystem.SelectPowerWiringTypeKey()
                End If
                _activeSystem.AutoControlWiring()
                SdoWrapper.AfterEditProcedure(False, Nothing, Nothing)

                _sdoWrapper.InputMode = inputMode

            Case InputModeTypes.操作配線
                ' 自動操作配線
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso
                    (_activeSystem.PowerSupplyWiringType = PowerSupplyWiringTypeKeys.None And
                    _activeSystem.ControlWires.Count = 0 And
                    _activeSystem.PowerWires.Count = 0) AndAlso
                    _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_E形エスパシオ Then
                    _activeSystem.SelectPowerWiringTypeKey()
                End If
                _activeSystem.AutoControlWiring()
            Case InputModeTypes.電源配線
                ' 自動電源配線
                If _root.PowerWiringSupported Then
                    ' For power wiring the same type selection applies, but only power wires are
                    ' counted and the application mode is not checked; the whole branch runs only
                    ' when the root reports power wiring support.
                    If _activeSystem.PowerSupplyWiringType = PowerSupplyWiringTypeKeys.None And
                        _activeSystem.PowerWires.Count = 0 AndAlso
                        _activeSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_E形エスパシオ Then
                        _activeSystem.SelectPowerWiringTypeKey()
                    End If
                    _activeSystem.AutoPowerSupplyWiring()
                    ' After automatic power wiring, polygon shapes on the power supply wiring
                    ' layer are collected.
                    _sdoWrapper.CollectPolygonShapes(_activeSystem.SdoPage.Shapes, PpgGlobalModule.ReservedLayerKeys.PowerSupplyWiring, Nothing, Nothing, False)
                End If
            ' Free refrigerant mode only runs automatic tubing, without the connection refresh or
            ' control wiring of the 冷媒配管 branch.
            Case InputModeTypes.冷媒配管_フリー
                _activeSystem.AutoTubing()
        End Select

        _sdoWrapper.SetRefreshFlg_All(True)
        ' Besides all the standard flags, the automatic valve refresh flag is raised for this
        ' final post-edit pass.
        _sdoWrapper.SetRefreshFlg_AutoRAPValve(True)
        _sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)

        If _activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                ' Only 海外版 refreshes the information layer and the tube info, and only in 系統図
                ' drawing mode. 国内 does nothing here.
                Case Root.ApplicationModeKeys.海外版
                    ' 冷媒配管情報の更新
                    _activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
                    ' 配管情報の更新
                    Call UpdateTubeInfo()
            End Select
        End If

        ' Undo history is cleared after the automatic routing, so neither the result nor earlier
        ' edits can be undone.
        _sdoActivePage.UndoBuffers.Clear()
        _sdoActivePage.Selection.Clear()
        _sdoActivePage.Draw()

        ' Menu enablement and the component tree are refreshed last because the selection was
        ' cleared and the system's contents changed.
        RefreshEditMenuEnabled()

        ' コンポーネントツリーの更新
        RefreshComponentTreeView()

        Me.Cursor = Cursors.Default
    End Sub

#End Region

End Class

' Keeps the main window's edit menu, context menu and toolbar in step with the drawing, and
' carries out the edit commands. RefreshEditMenuEnabled reads the active page's selection, the
' wrapper's input mode and, in 平面図 mode, the tube under the mouse cursor, then enables or shows
' each command. Every command that changes the page ends the same way: SetRefreshFlg_All,
' AfterEditProcedure, RefreshEditMenuEnabled, then a redraw, so the controls match the new state.
' Copy and cut first pass through IsShapeCopyJudgment, which drops some shapes from the selection.
' The floor manager dialog reconnects and recalculates each 平面図 tubing system after OK.
Imports System.Windows.Forms
Imports Lorvolin.DocumentObjects
Imports Belnedex.DrawingObjects
Imports Lorvolin.DialogObjects

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works out every edit-related control from the current state. It is called when the edit menu
    ''' opens and again after each edit command. It also updates _refreshEditMenuWorldPoint when the
    ''' cursor hit test runs.
    ''' </summary>
    Public Sub RefreshEditMenuEnabled()
        ' All may* flags start False. Any command that no check below switches on is hidden or
        ' disabled.
        Dim mayInputTube As Boolean = False
        Dim mayInputFancoilUnit As Boolean = False
        Dim mayInputProperty As Boolean = False
        Dim mayGrouping As Boolean = False
        Dim mayUngrouping As Boolean = False
        Dim mayInputLength As Boolean = False
        Dim mayInputTriple As Boolean = False
        Dim mayInputController As Boolean = False
        Dim mayHeaderJoint As Boolean = False
        Dim mayIndoorUnit As Boolean = False
        Dim mayTubingDetail As Boolean = False
        Dim mayInputRenewalDiameter As Boolean = False
        Dim mayRiser As Boolean = False
        Dim mayInputTubesize As Boolean = False
        Dim mayCanAddBranch As Boolean = False
        Dim mayCanSelectBranch As Boolean = False
        Dim mayHRBox As Boolean = False
        Dim mayCommentOnTube As Boolean = False
        Dim mayDrawSchematic As Boolean = False
        Dim mayGenerateSchematic As Boolean = False
        Dim mayDeleteTheCorrespondingTube As Boolean = False

        ' documents.ActiveItemがnothingか、pageがないならメニューを使用不可にする
        '---------------------------------------------------------
        Dim maySystemEdit As Boolean = True
        ' Editing stays allowed unless both a document and an active system exist and that system
        ' is read-only. With no active system, maySystemEdit stays True.
        If _documents.ActiveItem IsNot Nothing AndAlso _activeSystem IsNot Nothing Then
            maySystemEdit = Not _activeSystem.IsReadOnly
        End If

        ' With no wrapper or no active page, the Else branch disables the core items. The may*
        ' flags then stay False, so the context menu items below are hidden.
        If _sdoWrapper IsNot Nothing AndAlso _sdoWrapper.ActivePage IsNot Nothing Then
            Dim sdoPage As SdoPage = _sdoWrapper.ActivePage
            Dim maySelectInputDetail As Boolean = False

            'copy
            '---------------------------------------------------------
            If maySystemEdit = True Then
                If maySelectInputDetail = False Then
                    ' Copy follows the page's own CanCopy, but only while the system is editable.
                    editCopyMenuItem.Enabled = sdoPage.CanCopy
                Else
                    editCopyMenuItem.Enabled = False
                End If

                'cut
                '---------------------------------------------------------
                If maySelectInputDetail = False Then
                    ' Cut needs both copy and delete to be possible, because the cut handler does
                    ' both. The non-short-circuit And reads both properties.
                    editCutMenuItem.Enabled = sdoPage.CanCopy And sdoPage.CanDelete
                Else
                    editCutMenuItem.Enabled = False
                End If

                'Paste
                '---------------------------------------------------------
                If maySelectInputDetail = False Then
                    editPasteMenuItem.Enabled = sdoPage.CanPaste
                Else
                    editPasteMenuItem.Enabled = False
                End If

                'delete
                '---------------------------------------------------------
                If maySelectInputDetail = False Then
                    editDeleteMenuItem.Enabled = sdoPage.CanDelete
                Else
                    editDeleteMenuItem.Enabled = False
                End If
            Else
                ' On a read-only system the clipboard and delete commands are off whatever is
                ' selected. Undo and redo still follow the page's history below.
                editCopyMenuItem.Enabled = False
                editCutMenuItem.Enabled = False
                editPasteMenuItem.Enabled = False
                editDeleteMenuItem.Enabled = False
            End If

            '控え
            popupCopyMenuItem.Enabled = editCopyMenuItem.Enabled
            ' Context menu items and toolbar buttons mirror the menu items. The same mirroring is
            ' repeated after this block, so the no-page case is covered too.
            editCopyToolButton.Enabled = editCopyMenuItem.Enabled
            popupCutMenuItem.Enabled = editCutMenuItem.Enabled
            editCutToolButton.Enabled = editCutMenuItem.Enabled
            popupPasteMenuItem.Enabled = editPasteMenuItem.Enabled
            editPasteToolButton.Enabled = editPasteMenuItem.Enabled
            popupDeleteMenuItem.Enabled = editDeleteMenuItem.Enabled
            editDeleteToolButton.Enabled = editDeleteMenuItem.Enabled

            '---------------------------------------------------------
            editUndoMenuItem.Enabled = sdoPage.CanUndo()
            popupUndoMenuItem.Enabled = editUndoMenuItem.Enabled
            editUndoToolButton.Enabled = editUndoMenuItem.Enabled
            ' The undo and redo toolbar buttons are shown only while the edit menu itself is
            ' visible.
            editUndoToolButton.Visible = editMenuItem.Visible

            '---------------------------------------------------------
            editRedoMenuItem.Enabled = sdoPage.CanRedo()
            popupRedoMenuItem.Enabled = editRedoMenuItem.Enabled
            editRedoToolButton.Enabled = editRedoMenuItem.Enabled
            editRedoToolButton.Visible = editMenuItem.Visible

            ' objectTypes collects the object types found in the selection. managerFlg notes
            ' whether any selected indoor unit already belongs to a control wiring group, which is
            ' used to offer ungrouping.
            Dim objectTypes As New List(Of ObjectTypeKeys)
            Dim managerFlg As Boolean = False

            ' First pass over the selection, branching on the shape type: image, group,
            ' right-angle polyline or text.
            For Each sdoShape As SdoShape In sdoPage.Selection
                If sdoShape.ShapeType = SdoShapeTypes.イメージ Then
                    Dim obj As ObjectTypeKeys = GetObjectType(sdoShape.Tag)
                    If Not objectTypes.Contains(obj) Then
                        objectTypes.Add(obj)
                    End If
                    If obj = ObjectTypeKeys.室内機 Then
                        Dim vIndoorUnit As IndoorUnit = CType(sdoShape.Tag, IndoorUnit)
                        ' A group key above zero counts as grouped. For example, key 3 sets
                        ' managerFlg, while key 0 leaves it unchanged.
                        If vIndoorUnit.ControlWiringGroupKey > 0 Then
                            managerFlg = True
                        End If
                        mayIndoorUnit = True
                    End If

                    If obj = ObjectTypeKeys.ヘッダー Then
                        mayHeaderJoint = True
                    End If
                    ' The HRBox flag is set only when the root reports HR box support. Otherwise
                    ' HR box images do not affect the menu.
                    If _root.HRBoxSupported AndAlso obj = ObjectTypeKeys.HRBox Then
                        mayHRBox = True
                    End If
                ElseIf sdoShape.ShapeType = SdoShapeTypes.グループ Then
                    ' For group shapes, only Riser and UpDown tags are recorded. They are added
                    ' without the duplicate check, so objectTypes.Count can exceed the number of
                    ' distinct types.
                    If sdoShape.Tag IsNot Nothing AndAlso TypeOf sdoShape.Tag Is Riser Then
                        objectTypes.Add(GetObjectType(sdoShape.Tag))
                        mayRiser = True
                        mayInputProperty = True
                    ElseIf sdoShape.Tag IsNot Nothing AndAlso TypeOf sdoShape.Tag Is UpDown Then
                        objectTypes.Add(GetObjectType(sdoShape.Tag))
                        mayInputProperty = True
                    End If
                ElseIf sdoShape.ShapeType = SdoShapeTypes.直角ポリライン Then
                    Dim obj As ObjectTypeKeys = GetObjectType(sdoShape.Tag)
                    If Not objectTypes.Contains(obj) Then
                        objectTypes.Add(obj)
                    End If
                ElseIf sdoShape.ShapeType = SdoShapeTypes.テキスト Then
                    Dim objectType As ObjectTypeKeys = GetObjectType(sdoShape.Tag)
                    If Not objectTypes.Contains(objectType) Then
                        objectTypes.Add(objectType)
                    End If

                    ' Tag is cast straight to Comment here. A comment owned by a Tube offers
                    ' diameter input only in リニューアル operation mode, and always shows the
                    ' delete-corresponding-tube item.
                    If _activeSystem IsNot Nothing AndAlso TypeOf CType(sdoShape.Tag, Comment).OwnerObject Is Tube Then
                        mayInputRenewalDiameter = _activeSystem.OperationMode = OperationModeKeys.リニューアル
                        mayDeleteTheCorrespondingTube = True
                    End If
                End If
            Next

            '複数選択
            '---------------------------------------------------------
            Dim sameTypeCount As Integer = 0
            ' sameTypeCount counts how many of six equipment categories occur in the selection.
            ' For example, two indoor units plus one outdoor unit give 室外機 and 室内機, so the count
            ' is 2 and property input is off.
            If objectTypes.Contains(ObjectTypeKeys.室外機) Then
                sameTypeCount += 1
            End If
            If objectTypes.Contains(ObjectTypeKeys.室内機) Then
                sameTypeCount += 1
            End If
            If objectTypes.Contains(ObjectTypeKeys.氷蓄熱ユニット) Then
                sameTypeCount += 1
            End If
            If objectTypes.Contains(ObjectTypeKeys.ライザー) Then
                sameTypeCount += 1
            End If
            If objectTypes.Contains(ObjectTypeKeys.立上り立下がり) Then
                sameTypeCount += 1
            End If
            If objectTypes.Contains(ObjectTypeKeys.コントローラアダプタ) Then
                sameTypeCount += 1
            End If
            ' This assignment replaces whatever the Riser and UpDown branches set in the loop
            ' above. Property input for these categories needs exactly one category present.
            mayInputProperty = sameTypeCount = 1

            ' Wiring and controller types switch property input on even in a mixed selection. This
            ' overrides the count rule just above.
            If objectTypes.Contains(ObjectTypeKeys.リンク配線) _
               Or objectTypes.Contains(ObjectTypeKeys.インテリジェントコントローラ) _
               Or objectTypes.Contains(ObjectTypeKeys.マルチコントローラ) _
               Or objectTypes.Contains(ObjectTypeKeys.システムコントローラ) _
               Or objectTypes.Contains(ObjectTypeKeys.通信アダプタ) Then
                mayInputProperty = True
            End If
            ' A selection whose only recorded type is テキスト also allows property input.
            If objectTypes.Count = 1 And objectTypes.Contains(ObjectTypeKeys.テキスト) Then
                mayInputProperty = True
            End If

            '複数選択系
            If _sdoWrapper.InputMode = InputModeTypes.操作配線 Then
                ' In 操作配線 mode, grouping is offered when 室内機 is the only counted category and more
                ' than one shape is selected. Selection.Count includes shapes of uncounted types.
                ' Ungrouping follows managerFlg.
                If sameTypeCount = 1 Then
                    If objectTypes.Contains(ObjectTypeKeys.室内機) Then
                        If sdoPage.Selection.Count > 1 Then
                            mayGrouping = True
                        End If
                        mayUngrouping = managerFlg
                    End If
                End If
            End If
            ' The branch and bend-point checks below apply only in the two refrigerant tubing
            ' input modes.
            If _sdoWrapper.InputMode = InputModeTypes.冷媒配管 _
                Or _sdoWrapper.InputMode = InputModeTypes.冷媒配管_フリー Then
                If _activeSystem IsNot Nothing Then
                    'branch
                    mayCanSelectBranch = False
                    ' Scans every shape on _sdoActivePage, not just the selection. Finding any
                    ' Branch tag enables the select-branch item, and the scan stops at the first
                    ' one.
                    Dim selectableBranchFlg As Boolean = False
                    For Each branchShape As SdoShape In _sdoActivePage.Shapes
                        If TypeOf branchShape.Tag Is Branch Then
                            selectableBranchFlg = True
                            Exit For
                        End If
                    Next
                    popupSelectBranchMenuItem.Enabled = selectableBranchFlg
                End If

                ' The cursor hit test runs only in 平面図 mode and only when the page has a screen
                ' device to convert coordinates.
                If _activeSystem IsNot Nothing AndAlso _activeSystem.DrawingMode = DrawingModeKeys.平面図 AndAlso _sdoActivePage.ScreenDevice IsNot Nothing Then
                    Dim sdoDevice As SdoDevice = _sdoActivePage.ScreenDevice
                    ' The cursor position goes from screen coordinates to the page container's
                    ' client coordinates, then to world coordinates through the device.
                    Dim cursorPoint As Point = _sdoActivePage.OwnerContainer.PointToClient(Windows.Forms.Cursor.Position)
                    Dim wp As SdoPoint = sdoDevice.GetWorldPoint(cursorPoint)
                    ' Looks for a free-angle polyline on the refrigerant tubing layer at the
                    ' cursor's world point. It returns Nothing if there is none.
                    Dim sdoPipeline As SdoShape = _sdoWrapper.SearchSdoShapeEx(_sdoActivePage, wp, _
                                                                               ReservedLayerKeys.RefrigerantTubing, _
                                                                               SdoShapeTypes.ポリライン, _
                                                                               Nothing)
                    If sdoPipeline IsNot Nothing Then
                        Dim pipelineFitFlg As Boolean = False
                        Dim vertexFitFlg As Boolean = False
                        For index As Integer = 0 To sdoPipeline.Vertexes.Count - 1
                            ' Each vertex's world distance to the cursor is converted to device
                            ' pixels and compared with ShapeConnectPointHarfPixel. A hit on the
                            ' first or last vertex also sets vertexFitFlg.
                            If _sdoActivePage.ScreenDevice.GetDeviceWidth(SdoTools.GetPointDistance(sdoPipeline.Vertexes.Item(index), wp)) <= SdoConstants.ShapeConnectPointHarfPixel Then
                                pipelineFitFlg = True
                                mayCommentOnTube = True
                                If index = 0 OrElse index = sdoPipeline.Vertexes.Count - 1 Then
                                    vertexFitFlg = True
                                End If
                            End If
                        Next
                        mayCommentOnTube = True
                        mayDrawSchematic = True
                        ' Worked cases for a four-vertex tube. Cursor away from every vertex: a
                        ' bend can be added. Near vertex 1: tubesize is True and add-branch is
                        ' False. Near vertex 3, an endpoint: both are False, so the items are
                        ' hidden by the next check.
                        mayCanAddBranch = Not pipelineFitFlg
                        mayInputTubesize = pipelineFitFlg And Not vertexFitFlg

                        If mayCanAddBranch = False AndAlso mayInputTubesize = False Then
                            mayCommentOnTube = False
                            mayDrawSchematic = False
                        End If
                    End If

                    ' The world point is stored only when this hit-test branch runs. In other
                    ' modes the field keeps its previous value.
                    _refreshEditMenuWorldPoint = wp
                End If
            End If

            ' Second pass over the selection, classifying by GetObjectType alone regardless of
            ' shape type.
            For Each sdoShape As SdoShape In sdoPage.Selection
                Select Case GetObjectType(sdoShape.Tag)
                    Case ObjectTypeKeys.氷蓄熱ユニット
                        mayTubingDetail = True
                    Case ObjectTypeKeys.室内機
                        mayInputFancoilUnit = True
                    ' A selected tube shows the length and size-up items. Diameter input is shown
                    ' only when the system is in リニューアル operation mode.
                    Case ObjectTypeKeys.配管
                        mayInputTube = True
                        mayInputLength = True
                        If _activeSystem IsNot Nothing Then
                            mayInputRenewalDiameter = _activeSystem.OperationMode = OperationModeKeys.リニューアル
                        End If
                    Case ObjectTypeKeys.トリプル
                        mayInputTriple = True
                    Case ObjectTypeKeys.インテリジェントコントローラ,
                        ObjectTypeKeys.マルチコントローラ,
                        ObjectTypeKeys.システムコントローラ,
                    ObjectTypeKeys.通信アダプタ,
                    ObjectTypeKeys.コントローラアダプタ
                        mayInputController = True
                    Case ObjectTypeKeys.テキスト
                        ' A comment attached to a tube also shows the length input item.
                        If TypeOf CType(sdoShape.Tag, Comment).OwnerObject Is Tube Then
                            mayInputTube = True
                        End If
                End Select
            Next

            ' Rotation is enabled in 平面図 mode when any selected shape carries one of the listed
            ' equipment types. The loop stops at the first match.
            Dim rotateFlg As Boolean = False
            If _sdoActivePage IsNot Nothing AndAlso _activeSystem IsNot Nothing AndAlso _activeSystem.DrawingMode = DrawingModeKeys.平面図 Then
                For Each sdoShape As SdoShape In _sdoActivePage.Shapes.Selection
                    If sdoShape.Tag IsNot Nothing Then
                        If TypeOf sdoShape.Tag Is OutdoorUnit OrElse _
                           TypeOf sdoShape.Tag Is IndoorUnit OrElse _
                           TypeOf sdoShape.Tag Is IceThermalStorageUnit OrElse _
                           TypeOf sdoShape.Tag Is HeaderJoint OrElse _
                           TypeOf sdoShape.Tag Is CompoundSolenoidValve OrElse _
                           TypeOf sdoShape.Tag Is HRBox Then
                            rotateFlg = True
                            Exit For
                        End If
                    End If
                Next
            End If
            rotateLeftToolStripButton.Enabled = rotateFlg
            rotateRightToolStripButton.Enabled = rotateFlg
        Else
            ' With no page, the property command and both rotate buttons are also disabled, along
            ' with the edit items.
            editCopyMenuItem.Enabled = False
            editCutMenuItem.Enabled = False
            editPasteMenuItem.Enabled = False
            editDeleteMenuItem.Enabled = False
            editUndoMenuItem.Enabled = False
            editRedoMenuItem.Enabled = False
            editPropertyMenuItem.Enabled = False
            rotateLeftToolStripButton.Enabled = False
            rotateRightToolStripButton.Enabled = False
        End If
        ' This runs even without a page. 平面図 mode hides height input, overriding any selected
        ' indoor unit, and shows schematic generation.
        If _activeSystem IsNot Nothing AndAlso _activeSystem.DrawingMode = DrawingModeKeys.平面図 Then
            mayInputFancoilUnit = False
            mayGenerateSchematic = True
        End If
        ' Automatic header-joint tubing needs both a header and an indoor unit in the selection.
        Dim mayHeaderJointAndIndoorUnit As Boolean = mayHeaderJoint And mayIndoorUnit

        ' Repeats the mirroring so that the popup items and toolbar buttons also follow in the
        ' no-page branch.
        popupCopyMenuItem.Enabled = editCopyMenuItem.Enabled
        editCopyToolButton.Enabled = editCopyMenuItem.Enabled
        popupCutMenuItem.Enabled = editCutMenuItem.Enabled
        editCutToolButton.Enabled = editCutMenuItem.Enabled
        popupPasteMenuItem.Enabled = editPasteMenuItem.Enabled
        editPasteToolButton.Enabled = editPasteMenuItem.Enabled
        popupDeleteMenuItem.Enabled = editDeleteMenuItem.Enabled
        editDeleteToolButton.Enabled = editDeleteMenuItem.Enabled
        popupUndoMenuItem.Enabled = editUndoMenuItem.Enabled
        editUndoToolButton.Enabled = editUndoMenuItem.Enabled
        popupRedoMenuItem.Enabled = editRedoMenuItem.Enabled
        editRedoToolButton.Enabled = editRedoMenuItem.Enabled

        ' Context menu commands use Visible, not Enabled, so commands that do not apply disappear
        ' from the popup menu.
        popupRotateTripleMenuItem.Visible = mayInputTriple
        popupGroupingMenuItem.Visible = mayGrouping
        popupUnGroupingMenuItem.Visible = mayUngrouping
        popupAutoHeaderJointTubingMenuItem.Visible = mayHeaderJointAndIndoorUnit
        If _root.HRBoxSupported Then
            popupAutoHRBoxTubingMenuItem.Visible = mayHRBox AndAlso mayIndoorUnit
        Else
            popupAutoHRBoxTubingMenuItem.Visible = False
        End If
        popupTubeSizeUpMenuItem.Visible = mayInputLength
        popupInputLengthMenuItem.Visible = mayInputTube
        popupInputDiameterMenuItem.Visible = mayInputRenewalDiameter
        popupSelectBranchMenuItem.Visible = mayCanSelectBranch
        popupInputHeightMenuItem.Visible = mayInputFancoilUnit
        ' The separator is shown whenever any command from the group it divides is visible.
        popupLengthHeightSeparator.Visible = mayInputTube Or mayInputFancoilUnit Or mayInputTriple Or _
                                             mayGrouping Or mayUngrouping Or mayInputController Or mayTubingDetail Or mayCanSelectBranch Or mayRiser
        popUpControllerAddressSettingsMenuItem.Visible = mayInputController
        popupPropertyMenuItem.Visible = mayInputProperty
        editPropertyMenuItem.Enabled = mayInputProperty
        popupPropertySeparator.Visible = mayInputProperty
        ' editPropertyMenuItem.Enabled was just set to mayInputProperty, so this copies True. When
        ' the flag is False, the popup item keeps its old Enabled value but is hidden.
        If mayInputProperty Then
            popupPropertyMenuItem.Enabled = editPropertyMenuItem.Enabled
        End If

        addRiserBranchSetToolStripMenuItem.Visible = mayRiser
        ' Tubing detail visibility is updated only in 国内 application mode. In any other mode it
        ' keeps its current setting.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            popupTubingDetailMenuItem.Visible = mayTubingDetail
        End If
        ' The bend-point items come from the cursor hit test. Add is shown by mayDrawSchematic and
        ' enabled when no vertex is under the cursor. Remove is shown by mayCommentOnTube and
        ' enabled on an inner vertex.
        popupAddBendPointToolStripMenuItem.Visible = mayDrawSchematic
        popupAddBendPointToolStripMenuItem.Enabled = mayCanAddBranch
        popupRemoveBendPointToolStripMenuItem.Visible = mayCommentOnTube
        popupRemoveBendPointToolStripMenuItem.Enabled = mayInputTubesize

        ' Exactly one line-input item is visible and holds Ctrl+D. The shortcut is cleared from
        ' the hidden item before it is assigned to the visible one, so the two never share it.
        If _activeSystem IsNot Nothing AndAlso _activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
            editInputLineMenuItem.Visible = True
            editInputFreeAngleLineMenuItem.Visible = False
            editInputFreeAngleLineMenuItem.ShortcutKeys = Keys.None
            editInputLineMenuItem.ShortcutKeys = Keys.D Or Keys.Control
        Else
            editInputLineMenuItem.Visible = False
            editInputFreeAngleLineMenuItem.Visible = True
            editInputLineMenuItem.ShortcutKeys = Keys.None
            editInputFreeAngleLineMenuItem.ShortcutKeys = Keys.D Or Keys.Control
        End If

        ' The generate-schematic menu item, its button and both neighbouring separators share one
        ' flag.
        toolGenerateSchematicMenuItem.Visible = mayGenerateSchematic
        ToolStripSeparator7.Visible = mayGenerateSchematic
        toolGenerateSchematicButton.Visible = mayGenerateSchematic
        ToolStripSeparator10.Visible = mayGenerateSchematic

        popupDeleteTheCorrespondingPipeMenuItem.Visible = mayDeleteTheCorrespondingTube
    End Sub

    '編集メニュー
    '-------------------------------------------------------------------------------
    '説明　：　開いたときに入力可能メニュー更新
    '作成　：　2010/05/20
    '-------------------------------------------------------------------------------
    Private Sub editMenuItem_DropDownOpening(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) Handles editMenuItem.DropDownOpening
        ' Recalculating on every drop-down means the items reflect the selection and cursor
        ' position at the moment the menu opens.
        Call RefreshEditMenuEnabled()
    End Sub

    '入力状況に応じて配管線の入力モードを切り替える
    Private Sub editInputLineMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles editInputLineMenuItem.Click, editInputFreeAngleLineMenuItem.Click
        ' Shared by both line-input items. The input mode picks the layer. In refrigerant modes
        ' the clicked item picks right-angle or free polyline, while wiring modes always use a
        ' free polyline. Other input modes change nothing.
        Select Case _sdoWrapper.InputMode
            Case PpgGlobalModule.InputModeTypes.冷媒配管, InputModeTypes.冷媒配管_フリー
                _sdoActivePage.ActiveLayerKey = ReservedLayerKeys.RefrigerantTubing
                If sender Is editInputLineMenuItem Then
                    _sdoActivePage.ActionMode = SdoActionModes.直角ポリライン
                Else
                    _sdoActivePage.ActionMode = SdoActionModes.ポリライン
                End If
            Case PpgGlobalModule.InputModeTypes.操作配線
                _sdoActivePage.ActiveLayerKey = ReservedLayerKeys.ControlWiring
                _sdoActivePage.ActionMode = SdoActionModes.ポリライン
            Case PpgGlobalModule.InputModeTypes.電源配線
                _sdoActivePage.ActiveLayerKey = ReservedLayerKeys.PowerWiring
                _sdoActivePage.ActionMode = SdoActionModes.ポリライン
        End Select
    End Sub

    '-------------------------------------------------------------------------------
    '説明　：　切図処理
    '-------------------------------------------------------------------------------
    Private Sub editCutMenuItem_Click(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) Handles editCutMenuItem.Click
        ' The wait cursor is saved and restored around the cut.
        Dim savedCursor As Cursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' IsShapeCopyJudgment filters the selection and copies it. CanCopy is then checked again
        ' on the filtered selection. Shapes filtered out are neither copied nor deleted.
        Call Me.IsShapeCopyJudgment()
        If _sdoActivePage.CanCopy Then
            _sdoActivePage.Copy()
        End If
        If _sdoActivePage.CanDelete Then
            _sdoActivePage.Delete()
            ' The wrapper is refreshed before RefreshEditMenuEnabled, so the menu state is
            ' computed from the page after the deletion.
            _sdoWrapper.SetRefreshFlg_All(True)
            _sdoWrapper.AfterEditProcedure(True, Nothing, Nothing)
            Call Me.RefreshEditMenuEnabled()
            _sdoActivePage.Draw()
        End If
        System.Windows.Forms.Cursor.Current = savedCursor
    End Sub

    '-------------------------------------------------------------------------------
    '説明　：　コピー
    '-------------------------------------------------------------------------------
    Private Sub editCopyMenuItem_Click(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) Handles editCopyMenuItem.Click
        ' After the filtered copy, the menu is refreshed so that paste can become available.
        Call IsShapeCopyJudgment()
        Call RefreshEditMenuEnabled()
    End Sub

    ''' <summary>
    ''' Removes from the selection the shapes that must not be copied, then copies what remains. The
    ''' removed shapes stay deselected afterwards, which the user can see.
    ''' </summary>
    Private Sub IsShapeCopyJudgment()
        If _sdoActivePage.CanCopy Then
            Dim sdoShapes As New SdoShapeList
            ' The selection is first copied into a separate list, in reverse order, because the
            ' loop below removes items from the live Selection while iterating.
            For index As Integer = _sdoActivePage.Selection.Count - 1 To 0 Step -1
                sdoShapes.Add(_sdoActivePage.Selection.ItemAt(index))
            Next

            For Each shape As SdoShape In sdoShapes
                ' Text comments are dropped only when they sit on the layer that matches their
                ' status. Normal and tube texts go on Comment, equipment labels on
                ' EquipmentDrawingNumber, and branch data on BranchData. A text on any other layer
                ' stays selected.
                If shape.ShapeType = SdoShapeTypes.テキスト Then
                    Dim comment As Comment = TryCast(shape.Tag, Comment)
                    If comment IsNot Nothing Then
                        Select Case comment.Status
                            Case CommentStatusKeys.Normal
                                If shape.LayerKey = ReservedLayerKeys.Comment Then
                                    If _sdoActivePage.Selection.Contains(shape.Key) Then
                                        _sdoActivePage.Selection.Remove(shape.Key)
                                        ' The page is redrawn after each removal so the selection
                                        ' highlight updates.
                                        _sdoActivePage.Draw()
                                    End If
                                End If
                            Case CommentStatusKeys.Tube_LengthText, _
                                 CommentStatusKeys.Tube_RenewalGaz, _
                                 CommentStatusKeys.Tube_RenewalLiquid, _
                                 CommentStatusKeys.Tube_RenewalDischarge
                                If shape.LayerKey = ReservedLayerKeys.Comment Then
                                    If _sdoActivePage.Selection.Contains(shape.Key) Then
                                        _sdoActivePage.Selection.Remove(shape.Key)
                                        _sdoActivePage.Draw()
                                    End If
                                End If
                            Case CommentStatusKeys.OU_DrawingNo, _
                                 CommentStatusKeys.OU_ModelNumber, _
                                 CommentStatusKeys.IU_DrawingNo, _
                                 CommentStatusKeys.IU_RoomName, _
                                 CommentStatusKeys.IU_ModelNumber, _
                                 CommentStatusKeys.Adaptor_ModelNumber
                                If shape.LayerKey = ReservedLayerKeys.EquipmentDrawingNumber Then
                                    If _sdoActivePage.Selection.Contains(shape.Key) Then
                                        _sdoActivePage.Selection.Remove(shape.Key)
                                        _sdoActivePage.Draw()
                                    End If
                                End If
                            Case CommentStatusKeys.Br_Information
                                If shape.LayerKey = ReservedLayerKeys.BranchData Then
                                    If _sdoActivePage.Selection.Contains(shape.Key) Then
                                        _sdoActivePage.Selection.Remove(shape.Key)
                                        _sdoActivePage.Draw()
                                    End If
                                End If
                        End Select
                    End If
                ElseIf shape.ShapeType = SdoShapeTypes.グループ Then
                    ' A riser group is removed together with every child shape still selected.
                    ' Unlike the other branches, there is no redraw here.
                    If TypeOf shape.Tag Is Riser Then
                        For Each key As Integer In shape.ChildShapeKeys
                            If _sdoActivePage.Selection.Contains(key) Then
                                _sdoActivePage.Selection.Remove(key)
                            End If
                        Next
                        ' The group key is removed without a prior Contains check.
                        _sdoActivePage.Selection.Remove(shape.Key)
                    End If
                ElseIf shape.ShapeType = SdoShapeTypes.イメージ Then
                    ' Shapes of these four equipment types are always excluded from copying.
                    If TypeOf shape.Tag Is SolenoidValve OrElse _
                       TypeOf shape.Tag Is HRBox OrElse _
                       TypeOf shape.Tag Is CompoundSolenoidValve OrElse _
                       TypeOf shape.Tag Is SafetyShutoffValveKit Then
                        If _sdoActivePage.Selection.Contains(shape.Key) Then
                            _sdoActivePage.Selection.Remove(shape.Key)
                            _sdoActivePage.Draw()
                        End If
                    End If
                End If
            Next
            ' If the filtering removed everything, nothing is copied and the clipboard keeps its
            ' previous contents.
            If _sdoActivePage.Selection.Count > 0 Then
                _sdoActivePage.Copy()
            End If
        End If
    End Sub

    '-------------------------------------------------------------------------------
    '説明　：　ペーストする
    '-------------------------------------------------------------------------------
    Private Sub editPasteMenuItem_Click(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) Handles editPasteMenuItem.Click
        ' Paste follows the same pattern as the other edits: wait cursor, edit, wrapper refresh,
        ' menu refresh, redraw, then the cursor is restored.
        If _sdoActivePage.CanPaste Then
            Dim savedCursor As Cursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            _sdoActivePage.Paste()
            _sdoWrapper.SetRefreshFlg_All(True)
            _sdoWrapper.AfterEditProcedure(True, Nothing, Nothing)
            Call Me.RefreshEditMenuEnabled()
            _sdoActivePage.Draw()
            System.Windows.Forms.Cursor.Current = savedCursor
        End If
    End Sub

    '削除
    '-------------------------------------------------------------------------------
    '作成　：　2010/06
    '-------------------------------------------------------------------------------
    Private Sub editDeleteMenuItem_Click(ByVal sender As System.Object, _
                                         ByVal e As System.EventArgs) Handles editDeleteMenuItem.Click
        ' Delete runs only while the wrapper is in its Normal action mode. The non-short-circuit
        ' And evaluates both conditions.
        If _sdoActivePage.CanDelete And _sdoWrapper.SdoWrapperActionMode = PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal Then
            Dim savedCursor As Cursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            _sdoActivePage.Delete()
            _sdoWrapper.SetRefreshFlg_All(True)
            _sdoWrapper.AfterEditProcedure(True, Nothing, Nothing)
            Call Me.RefreshEditMenuEnabled()
            _sdoActivePage.Draw()
            System.Windows.Forms.Cursor.Current = savedCursor
        End If

    End Sub

    '基本操作図面の編集を1手戻す
    '-------------------------------------------------------------------------------
    Private Sub editUndoMenuItem_Click(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) Handles editUndoMenuItem.Click
        If _sdoActivePage.CanUndo Then
            Dim savedCursor As Cursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' AfterEditEventCancel is raised around Undo and always lowered in Finally. If Undo
            ' throws, the undo buffers are cleared and the usual refresh still runs.
            Try
                _activeSystem.AfterEditEventCancel = True
                _sdoActivePage.Undo()
            Catch ex As Exception
                _activeSystem.SdoPage.UndoBuffers.Clear()
            Finally
                _activeSystem.AfterEditEventCancel = False
            End Try
            _sdoWrapper.SetRefreshFlg_All(True)
            _sdoWrapper.AfterEditProcedure(True, Nothing, Nothing)
            Call Me.RefreshEditMenuEnabled()
            _sdoActivePage.Draw()
            System.Windows.Forms.Cursor.Current = savedCursor
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the undo handler. A failing Redo also clears the undo buffers of the active system's
    ''' page.
    ''' </summary>
    Private Sub editRedoMenuItem_Click(ByVal sender As System.Object, _
                                       ByVal e As System.EventArgs) Handles editRedoMenuItem.Click
        If _sdoActivePage.CanRedo Then
            Dim savedCursor As Cursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Try
                _activeSystem.AfterEditEventCancel = True
                _sdoActivePage.Redo()
            Catch ex As Exception
                _activeSystem.SdoPage.UndoBuffers.Clear()
            Finally
                _activeSystem.AfterEditEventCancel = False
            End Try
            _sdoWrapper.SetRefreshFlg_All(True)
            _sdoWrapper.AfterEditProcedure(True, Nothing, Nothing)
            Call Me.RefreshEditMenuEnabled()
            _sdoActivePage.Draw()
            System.Windows.Forms.Cursor.Current = savedCursor
        End If
    End Sub

    Private Sub editFloorManagerMenuItem_Click(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) Handles editFloorManagerMenuItem.Click
        ' On OK, each tubing system of the active document in 平面図 mode is reworked. The plan
        ' wrapper is selected, the background is refreshed, equipment is reconnected to floors,
        ' floor tabs are retitled, pages are redrawn, and the system is recalculated.
        Dim dialog As New FloorManagerDialog(_root, Nothing, False, False)
        If dialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            For Each ts As TubingSystem In _root.ActiveDocument.TubingSystems
                '平面図の場合、保有機器の再接続を行う
                If ts.DrawingMode = DrawingModeKeys.平面図 Then
                    _root.MainWindow.SelectSdoWrapper(DrawingModeKeys.平面図, False)
                    ts.RefreshBackGroundImage()
                    ts.ConnectEquipmentsToFloors()
                    For Each fl As Floor In ts.FloorList.Values
                        ' A floor without a tab is skipped for the rename, but its page is still
                        ' redrawn.
                        Dim tab As C1.Win.C1Command.C1DockingTabPage = ts.GetFloorTab(fl.Key)
                        If tab IsNot Nothing Then
                            tab.Text = fl.FloorName
                        End If
                        fl.Page.Draw()
                    Next
                    RefreshTubingSystem(ts)
                End If
            Next
        End If
        ' The loop may have switched to the 平面図 wrapper, so the active system's own wrapper is
        ' selected again here. This happens even if the dialog was cancelled.
        If _activeSystem IsNot Nothing Then
            SelectSdoWrapper(_activeSystem.DrawingMode, False)
            _sdoWrapper.SetRefreshFlg_All(True)
            ' Unlike the edit commands, this passes False as the first argument to
            ' AfterEditProcedure.
            _sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
        End If
        ' The dialog is disposed only after its results have been applied.
        dialog.Dispose()
    End Sub

    ''' <summary>
    ''' Recalculates a tubing system in a fixed order: elevation, branches, model numbers, tube
    ''' judgement and results. A full-range error check comes last.
    ''' </summary>
    Private Sub RefreshTubingSystem(ByVal ts As DocumentObjects.TubingSystem)
        ts.RefreshElevation()
        ts.Drawing.RefreshBranch()
        ts.Drawing.RefreshModelNumbers()
        ts.TubeJudgement()
        ts.RefreshResult()
        ts.ErrorCheck(ErrorCheckRangeKeys.All)
    End Sub

    Private Sub editRoomManagerMenuItem_Click(ByVal sender As System.Object, _
                                              ByVal e As System.EventArgs) Handles editRoomManagerMenuItem.Click
        ' The room manager result is not checked, and no refresh follows it.
        Dim dialog As New RoomManagerDialog(_root, Nothing)
        dialog.ShowDialog(Me)
        dialog.Dispose()
    End Sub

    ''' <summary>
    ''' Properties are shown for the shape itself only when exactly one shape is selected and its
    ''' Tag is a LinkSystem or one of the four controller types. Every other case calls ShowProperty
    ''' with Nothing. The Or chain evaluates all four TypeOf tests.
    ''' </summary>
    Private Sub editPropertyMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles editPropertyMenuItem.Click
        If _sdoActivePage.Selection.Count = 1 Then
            Dim shape As SdoShape = _sdoActivePage.Selection.ItemAt(0)
            If TypeOf shape.Tag Is DocumentObjects.LinkSystem Then
                _sdoWrapper.ShowProperty(shape)
                Exit Sub
            ElseIf TypeOf shape.Tag Is IntelligentController Or TypeOf shape.Tag Is MultiController Or TypeOf shape.Tag Is SystemController Or TypeOf shape.Tag Is ComunicationAdapter Then
                _sdoWrapper.ShowProperty(shape)
                Exit Sub
            End If
        End If
        _sdoWrapper.ShowProperty(Nothing)
    End Sub
End Class

' Holds the view-menu, toolbar and tool handlers of the main window. Radio-style menu groups set
' their Checked states, save the chosen TextDisplayModes value in the active document's
' Properties, switch matching layers on each tubing system's pages, and then redraw only the
' active system's page. Toolbar handlers zoom, rotate and toggle display options on
' _sdoActivePage, and tool items switch branch types, auto-branch risers and convert to a
' schematic. The handlers share _root.ActiveDocument, _activeSystem, _sdoWrapper and
' _sdoActivePage. Several buttons forward to a menu item through PerformClick, so each command's
' logic lives in one handler.
#Region " Imports "

Imports Belnedex.DrawingObjects.DrawingObjectsModule
Imports Belnedex.DrawingObjects.BaseCollections
Imports Belnedex.CadDrawing.O19_12

Imports Belnedex.CadRuntime.O19_12
Imports Belnedex.Utilities
Imports Belnedex.DrawingObjects
Imports Sanyo.Calculation

Imports Lorvolin.DocumentObjects


#End Region
Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

#Region " Enums "

#End Region

#Region " Fields "

#End Region

#Region " Properties "

#End Region

#Region " Events "

#End Region

#Region " Menu "



    ''' <summary>
    ''' The document property keeps the choice, and the loop changes pages that already exist. In
    ''' 系統図 mode the balance-tube layer is shown only when the refrigerant tubing layer is visible,
    ''' so it stays hidden under a hidden tubing layer. In 平面図 mode the balance-tube layer of every
    ''' floor page is shown with no such check. Only the active system's page is redrawn here.
    ''' </summary>
    Private Sub viewShowBalancePipeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewShowBalancePipeMenuItem.Click
        Me.viewShowBalancePipeMenuItem.Checked = True
        Me.viewHideBalancePipeMenuItem.Checked = False
        Me._root.ActiveDocument.Properties.BalancePipeDisplayMode = TextDisplayModes.Code

        For Each ts As TubingSystem In Me._root.ActiveDocument.TubingSystems
            Select Case ts.DrawingMode
                Case DrawingModeKeys.系統図
                    If ts.SdoPage.Layers.Item(ReservedLayerKeys.RefrigerantTubing).Visible Then
                        ts.SdoPage.Layers.Item(ReservedLayerKeys.DrawingSchematicBalanceTube).Visible = True
                    End If
                Case DrawingModeKeys.平面図
                    For Each f As Floor In ts.FloorList.Values
                        f.Page.Layers.Item(ReservedLayerKeys.DrawingCaptureBalanceTube).Visible = True
                    Next
            End Select
        Next
        If Me._activeSystem IsNot Nothing Then
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the show handler. In 系統図 mode the balance layer is hidden only when the
    ''' refrigerant tubing layer is visible, so a page whose tubing layer is hidden keeps its
    ''' balance layer's previous visibility.
    ''' </summary>
    Private Sub viewHideBalancePipeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewHideBalancePipeMenuItem.Click
        Me.viewShowBalancePipeMenuItem.Checked = False
        Me.viewHideBalancePipeMenuItem.Checked = True
        Me._root.ActiveDocument.Properties.BalancePipeDisplayMode = TextDisplayModes.Hide
        For Each ts As TubingSystem In Me._root.ActiveDocument.TubingSystems
            Select Case ts.DrawingMode
                Case DrawingModeKeys.系統図
                    If ts.SdoPage.Layers.Item(ReservedLayerKeys.RefrigerantTubing).Visible Then
                        ts.SdoPage.Layers.Item(ReservedLayerKeys.DrawingSchematicBalanceTube).Visible = False
                    End If
                Case DrawingModeKeys.平面図
                    For Each f As Floor In ts.FloorList.Values
                        f.Page.Layers.Item(ReservedLayerKeys.DrawingCaptureBalanceTube).Visible = False
                    Next
            End Select
        Next
        If Me._activeSystem IsNot Nothing Then
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub


    ''' <summary>
    ''' The three branch-information items act as one exclusive group: each handler checks its own
    ''' item and unchecks the other two. No layer is toggled here. The mode is stored first, and
    ''' then RefreshInformationLayer and Draw run on the active system only. Other tubing systems
    ''' are not refreshed by this handler.
    ''' </summary>
    Private Sub viewHideBranchInformationMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewHideBranchInformationMenuItem.Click
        Me.viewHideBranchInformationMenuItem.Checked = True
        Me.viewShowBranchCodeMenuItem.Checked = False
        Me.viewShowBranchModelsMenuItem.Checked = False
        Me._root.ActiveDocument.Properties.AccessoriesDisplayMode = TextDisplayModes.Hide
        If Me._activeSystem IsNot Nothing Then
            Me._activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the hide item, storing TextDisplayModes.Code.
    ''' </summary>
    Private Sub viewShowBranchCodeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewShowBranchCodeMenuItem.Click
        Me.viewHideBranchInformationMenuItem.Checked = False
        Me.viewShowBranchCodeMenuItem.Checked = True
        Me.viewShowBranchModelsMenuItem.Checked = False
        Me._root.ActiveDocument.Properties.AccessoriesDisplayMode = TextDisplayModes.Code
        If Me._activeSystem IsNot Nothing Then
            Me._activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the hide item, storing TextDisplayModes.Model.
    ''' </summary>
    Private Sub viewShowBranchModelsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewShowBranchModelsMenuItem.Click
        Me.viewHideBranchInformationMenuItem.Checked = False
        Me.viewShowBranchCodeMenuItem.Checked = False
        Me.viewShowBranchModelsMenuItem.Checked = True
        Me._root.ActiveDocument.Properties.AccessoriesDisplayMode = TextDisplayModes.Model
        If Me._activeSystem IsNot Nothing Then
            Me._activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub


    ''' <summary>
    ''' Terminal connection text is handled only for 系統図 systems, so 平面図 systems fall through the
    ''' Select untouched. The terminal layer changes only while the control wiring layer is visible.
    ''' </summary>
    Private Sub viewHideTerminalConnectionMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewHideTerminalConnectionMenuItem.Click
        Me.viewHideTerminalConnectionMenuItem.Checked = True
        Me.viewShowTerminalConnectionMenuItem.Checked = False
        Me._root.ActiveDocument.Properties.TerminalConnection = TextDisplayModes.Hide
        For Each ts As TubingSystem In Me._root.ActiveDocument.TubingSystems
            Select Case ts.DrawingMode
                Case DrawingModeKeys.系統図
                    If ts.SdoPage.Layers.Item(ReservedLayerKeys.ControlWiring).Visible Then
                        ts.SdoPage.Layers.Item(ReservedLayerKeys.TerminalConnection).Visible = False
                    End If
            End Select
        Next
        If Me._activeSystem IsNot Nothing Then
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' The shown state is stored as TextDisplayModes.Code. There is no separate show value.
    ''' </summary>
    Private Sub veiwShowTerminalConnectionMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewShowTerminalConnectionMenuItem.Click
        Me.viewHideTerminalConnectionMenuItem.Checked = False
        Me.viewShowTerminalConnectionMenuItem.Checked = True
        Me._root.ActiveDocument.Properties.TerminalConnection = TextDisplayModes.Code
        For Each ts As TubingSystem In Me._root.ActiveDocument.TubingSystems
            Select Case ts.DrawingMode
                Case DrawingModeKeys.系統図
                    If ts.SdoPage.Layers.Item(ReservedLayerKeys.ControlWiring).Visible Then
                        ts.SdoPage.Layers.Item(ReservedLayerKeys.TerminalConnection).Visible = True
                    End If
            End Select
        Next
        If Me._activeSystem IsNot Nothing Then
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Same gating as terminal connections: only 系統図 pages whose control wiring layer is visible
    ''' have their power information layer changed.
    ''' </summary>
    Private Sub viewHidePowerInformationMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewHidepowerInformationMenuItem.Click
        Me.viewHidepowerInformationMenuItem.Checked = True
        Me.viewShowpowerInformationMenuItem.Checked = False
        Me._root.ActiveDocument.Properties.PowerInformation = TextDisplayModes.Hide
        For Each ts As TubingSystem In Me._root.ActiveDocument.TubingSystems
            Select Case ts.DrawingMode
                Case DrawingModeKeys.系統図
                    If ts.SdoPage.Layers.Item(ReservedLayerKeys.ControlWiring).Visible Then
                        ts.SdoPage.Layers.Item(ReservedLayerKeys.PowerInformation).Visible = False
                    End If
            End Select
        Next
        If Me._activeSystem IsNot Nothing Then
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' The shown state is stored as TextDisplayModes.Code. As with hiding, pages with a hidden
    ''' control wiring layer keep their old visibility.
    ''' </summary>
    Private Sub veiwShowPowerInformationMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewShowpowerInformationMenuItem.Click
        Me.viewHidepowerInformationMenuItem.Checked = False
        Me.viewShowpowerInformationMenuItem.Checked = True
        Me._root.ActiveDocument.Properties.PowerInformation = TextDisplayModes.Code
        For Each ts As TubingSystem In Me._root.ActiveDocument.TubingSystems
            Select Case ts.DrawingMode
                Case DrawingModeKeys.系統図
                    If ts.SdoPage.Layers.Item(ReservedLayerKeys.ControlWiring).Visible Then
                        ts.SdoPage.Layers.Item(ReservedLayerKeys.PowerInformation).Visible = True
                    End If
            End Select
        Next
        If Me._activeSystem IsNot Nothing Then
            Me._activeSystem.SdoPage.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the tubing size list view placed correctly after every resize of the window.
    ''' </summary>
    Private Sub MainWindow_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.RefreshTubingSizeListViewPosition()

    End Sub

    ''' <summary>
    ''' The detail dialog opens only in 国内 application mode with an active system. Otherwise the
    ''' click does nothing. The dialog is disposed explicitly because a form shown with ShowDialog
    ''' is not disposed when it closes.
    ''' </summary>
    Private Sub popupTubingDetailMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popupTubingDetailMenuItem.Click
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso Not Me._activeSystem Is Nothing Then
            Dim d As New DialogObjects.tubingDetailDialog(Me._root)
            d.ShowDialog(Me)
            d.Dispose()
        End If
    End Sub

    Private Sub nonDocumentImagePanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles nonDocumentImagePanel.Paint

    End Sub


#End Region

    Private Sub mainSplitContainer_SplitterMoving(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterCancelEventArgs) Handles mainSplitContainer.SplitterMoving

    End Sub


    ''' <summary>
    ''' Without an active document nothing happens, which also keeps the later property reads from
    ''' failing. After the modal password dialog closes, the document properties are read again.
    ''' ManagerMode refreshes the component tree and menus, and SHDisplayMode reloads the error
    ''' list. The two checks are independent, so both can run.
    ''' </summary>
    Private Sub _managerModeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles _managerModeToolStripMenuItem.Click
        If Me._root.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        Dim f = New DialogObjects.PasswordInputDialog(_root)
        f.StartPosition = FormStartPosition.CenterParent
        f.ShowDialog(Me)
        f.Dispose()
        If Me._root.ActiveDocument.Properties.ManagerMode Then
            Me.RefreshComponentTreeView()
            Me.RefreshMenuItems()
        End If
        If Me._root.ActiveDocument.Properties.SHDisplayMode Then
            Me.ReloadErrorList()
        End If
    End Sub


    ''' <summary>
    ''' Two branch schemes exist. If the outdoor unit division has isUseChangeBranchFlg, the enum
    ''' UseBranchType toggles between OldBranch and NewBranch. Otherwise, if the division has
    ''' NewBranchFlag, the Boolean UseNewBranchFlag toggles. If neither flag is set, an exclamation
    ''' message is shown instead. Each switch asks for OK first, and Cancel leaves everything
    ''' unchanged. With no active system the click is silently ignored.
    ''' </summary>
    Private Sub toolSwichBranch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolSwichBranch.Click

        If Not Me._activeSystem Is Nothing Then
            ' A system without an outdoor unit division gets the else branch at the end, which
            ' tells the user to place an outdoor unit first.
            If Not Me._activeSystem.OutdoorUnitDivision Is Nothing Then
                If Me._activeSystem.OutdoorUnitDivision.isUseChangeBranchFlg Then
                    If Me._activeSystem.UseBranchType = UseBranchTypes.OldBranch Then
                        If MessageBox.Show("旧分岐管から新分岐管へ切替ます。よろしいでしょうか？",
                               Application.ProductName,
                               MessageBoxButtons.OKCancel,
                               MessageBoxIcon.Exclamation) = DialogResult.OK Then

                            Me._activeSystem.UseBranchType = UseBranchTypes.NewBranch
                            ' After each confirmed switch the steps run in this order: refresh the
                            ' drawing's model numbers for the new branch type, rebuild the joint
                            ' list, run the wrapper's after-edit step, then redraw the active
                            ' page. The same four steps follow in every branch.
                            Me._activeSystem.Drawing.RefreshModelNumbers()
                            Me.UpdateJointList()

                            Me._sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
                            Me._sdoActivePage.Draw()
                        End If

                    Else
                        If MessageBox.Show("新分岐管から旧分岐管へ切替ます。よろしいでしょうか？",
                               Application.ProductName,
                               MessageBoxButtons.OKCancel,
                               MessageBoxIcon.Exclamation) = DialogResult.OK Then
                            Me._activeSystem.UseBranchType = UseBranchTypes.OldBranch
                            Me._activeSystem.Drawing.RefreshModelNumbers()
                            Me.UpdateJointList()

                            Me._sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
                            Me._sdoActivePage.Draw()
                        End If
                    End If
                ElseIf Me._activeSystem.OutdoorUnitDivision.NewBranchFlag Then
                    ' In this scheme the branch type is the Boolean flag, not UseBranchType. A
                    ' False value is treated as the old branch.
                    If Me._activeSystem.UseNewBranchFlag = False Then
                        If MessageBox.Show("旧分岐管から新分岐管へ切替ます。よろしいでしょうか？",
                               Application.ProductName,
                               MessageBoxButtons.OKCancel,
                               MessageBoxIcon.Exclamation) = DialogResult.OK Then

                            Me._activeSystem.UseNewBranchFlag = True
                            Me._activeSystem.Drawing.RefreshModelNumbers()
                            Me.UpdateJointList()

                            Me._sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
                            Me._sdoActivePage.Draw()
                        End If

                    Else
                        If MessageBox.Show("新分岐管から旧分岐管へ切替ます。よろしいでしょうか？",
                               Application.ProductName,
                               MessageBoxButtons.OKCancel,
                               MessageBoxIcon.Exclamation) = DialogResult.OK Then

                            Me._activeSystem.UseNewBranchFlag = False
                            Me._activeSystem.Drawing.RefreshModelNumbers()
                            Me.UpdateJointList()

                            Me._sdoWrapper.AfterEditProcedure(False, Nothing, Nothing)
                            Me._sdoActivePage.Draw()
                        End If
                    End If
                Else
                    MessageBox.Show("室外機が新分岐管に対応していません。",
                                    Application.ProductName,
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Exclamation)
                End If

            Else
                MessageBox.Show("室外機を設置してください。",
                                Application.ProductName,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each floor the old print-range shapes are removed first, so repeated calls leave one
    ''' rectangle per floor. The region comes from the first shape in page order on the MarginRect
    ''' layer (through its TopMost) or on the MergeRect layer, whichever appears first. If neither
    ''' exists, the page's paper region is used.
    ''' </summary>
    Private Sub ResetPrintRange(ts As TubingSystem)
        For Each f As Floor In ts.FloorList.Values
            Me._sdoWrapper.RemoveShapesByLayerKey(f.Page, ReservedLayerKeys.PrintRange)
            Dim sr As New SdoRectRegion
            Dim mrlk As SdoShape = Nothing
            For Each s As SdoShape In f.Page.Shapes
                If s.LayerKey = ReservedLayerKeys.MarginRect Then
                    mrlk = s.TopMost
                    Exit For
                ElseIf s.LayerKey = ReservedLayerKeys.MergeRect Then
                    mrlk = s
                    Exit For
                End If
            Next
            If mrlk Is Nothing Then
                sr = f.Page.GetDrawPaperRectRegion
            Else
                sr = mrlk.RectRegion
            End If

            ' The rectangle is built from opposite corners of the region. For example, X1=0, Y1=0,
            ' X2=4200, Y2=2970 gives the points (0,2970) and (4200,0).
            Dim p1 = New SdoPoint(sr.X1, sr.Y2)
            Dim p2 = New SdoPoint(sr.X2, sr.Y1)

            Dim r = f.Page.Shapes.AddRectangle(p1, p2, ReservedLayerKeys.PrintRange)

            r.LineColor = SpgDrawingConfig.SystemBorderColor
            r.LineStyle = Drawing2D.DashStyle.Dot
            r.LineColor = Color.DodgerBlue
            r.LinePrintWidth.Items.Clear()
            r.LineWidth = 150
            r.Refresh()

            ' The rectangle and the floor's PrintRange point to each other, through the shape's
            ' Tag and the PrintRange.Shape property. Each floor page is redrawn inside the loop.
            r.Tag = f.PrintRange
            f.PrintRange.Shape = r
            f.Page.Draw()

        Next

    End Sub

    ''' <summary>
    ''' Opens the floor manager modally with Nothing and two False flags, then disposes it, since
    ''' modal forms are not disposed on close.
    ''' </summary>
    Private Sub tempFloorManagerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles tempFloorManagerToolStripMenuItem.Click
        Dim fmd As New DialogObjects.FloorManagerDialog(_root, Nothing, False, False)
        fmd.ShowDialog(Me)
        fmd.Dispose()

    End Sub

    ''' <summary>
    ''' Reports the outdoor and indoor unit counts of the active system in a message box, or a
    ''' no-active-system message when none is set.
    ''' </summary>
    Private Sub ShowTubingSystemInfoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowTubingSystemInfoToolStripMenuItem.Click
        Dim strText As String = ""
        If Not Me._activeSystem Is Nothing Then
            strText = "室外機 : " & Me._activeSystem.OutdoorUnits.Count.ToString
            strText &= "室内機 : " & Me._activeSystem.IndoorUnits.Count.ToString
        Else
            strText = "アクティブ系統なし"
        End If
        MessageBox.Show(strText,
                    Application.ProductName,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Information)

    End Sub

#Region " Zoom Change "

    ''' <summary>
    ''' Each zoom handler does nothing while there is no active page.
    ''' </summary>
    Private Sub zoomAllToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles zoomAllToolStripButton.Click
        If Me._sdoActivePage Is Nothing Then Return
        Me._sdoActivePage.ZoomAll(False)
    End Sub

    ''' <summary>
    ''' One handler serves both buttons, and the sender's identity decides between zooming in and
    ''' out.
    ''' </summary>
    Private Sub zoomInOutToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles zoomInToolStripButton.Click, zoomOutToolStripButton.Click
        If Me._sdoActivePage Is Nothing Then Return
        If sender Is Me.zoomInToolStripButton Then
            Me._sdoActivePage.ZoomIn()
        Else
            Me._sdoActivePage.ZoomOut()
        End If
    End Sub


    ''' <summary>
    ''' Needs an active system with at least one outdoor unit. In 系統図 mode the view zooms to the
    ''' system's BorderRect with X2 widened by one.
    ''' </summary>
    Private Sub zoomSystemToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles zoomSystemToolStripButton.Click
        If Me._sdoActivePage Is Nothing Then Return
        If Me._activeSystem Is Nothing OrElse Me._activeSystem.OutdoorUnits.Count = 0 Then Return
        If Me._activeSystem.DrawingMode = DrawingModeKeys.系統図 Then
            Dim r = New SdoRectRegion(Me._activeSystem.BorderRect.X1, Me._activeSystem.BorderRect.Y1, Me._activeSystem.BorderRect.X2 + 1, Me._activeSystem.BorderRect.Y2)
            Me._sdoActivePage.ZoomArea(r)
        Else
            ' In other modes, only shapes tagged with the listed equipment, tube, wire or comment
            ' types are gathered. Their combined range is padded by GetMarginRect with 500 and
            ' used as the zoom area. Untagged shapes never affect the area.
            Dim selecteditem As New SdoShapeCollection(Me._sdoActivePage)
            For Each s As SdoShape In Me._sdoActivePage.Shapes
                If s.Tag Is Nothing Then
                    Continue For
                End If
                If TypeOf s.Tag Is OutdoorUnit OrElse TypeOf s.Tag Is IndoorUnit OrElse TypeOf s.Tag Is Tube OrElse
                    TypeOf s.Tag Is HeaderJoint OrElse TypeOf s.Tag Is Branch OrElse
                    TypeOf s.Tag Is SolenoidValve OrElse TypeOf s.Tag Is CompoundSolenoidValve OrElse TypeOf s.Tag Is HRBox OrElse
                    TypeOf s.Tag Is ControlWire OrElse TypeOf s.Tag Is Comment Then
                    selecteditem.Add(s)
                End If
            Next
            Dim rr = GetMarginRect(selecteditem.GetAllRangeRect, 500)
            Me._sdoActivePage.ZoomArea(rr)
        End If

    End Sub

    ''' <summary>
    ''' Rotation works only in 平面図 mode and only on selected shapes tagged with the listed unit
    ''' types. The list includes IceThermalStorageUnit and leaves out tubes, branches, wires and
    ''' comments, unlike the zoom list.
    ''' </summary>
    Private Sub rotateToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rotateLeftToolStripButton.Click, rotateRightToolStripButton.Click
        If Me._sdoActivePage Is Nothing Then Return
        If Me._activeSystem Is Nothing OrElse Me._activeSystem.DrawingMode <> DrawingModeKeys.平面図 Then Return
        Dim selecteditem As New SdoShapeCollection(Me._sdoActivePage)
        For Each s As SdoShape In Me._sdoActivePage.Shapes.Selection
            If s.Tag Is Nothing Then
                Continue For
            End If
            If TypeOf s.Tag Is OutdoorUnit OrElse TypeOf s.Tag Is IndoorUnit OrElse TypeOf s.Tag Is IceThermalStorageUnit OrElse
                TypeOf s.Tag Is HeaderJoint OrElse TypeOf s.Tag Is CompoundSolenoidValve OrElse TypeOf s.Tag Is HRBox Then
                selecteditem.Add(s)
            End If
        Next
        If selecteditem.Count > 0 Then
            For Each s As SdoShape In selecteditem
                Dim a = s.Angle
                ' Left adds 45 and right subtracts 45, then wraps. For example, 330 rotated left
                ' gives 375, which becomes 15, and 20 rotated right gives -25, which becomes 335.
                If sender Is Me.rotateLeftToolStripButton Then
                    a += 45
                    If a > 360 Then
                        a -= 360
                    End If
                Else
                    a -= 45
                    If a < 0 Then
                        a += 360
                    End If
                End If
                s.Angle = a
                s.Refresh()
            Next
            ' The information layer is refreshed and the page redrawn once, after all shapes are
            ' rotated. If no selected shape matched, nothing is refreshed.
            Me._activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            Me._sdoActivePage.Draw()
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Forwards to the edit menu's floor manager item, so toolbar and menu run the same handler.
    ''' </summary>
    Private Sub floorManagerToolStripButton_Click(sender As Object, e As EventArgs) Handles floorManagerToolStripButton.Click

        Me.editFloorManagerMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' Auto-branching needs exactly one selected shape that is a group tagged with a Riser. Any
    ''' other selection shows the error text from the text resources. The conditions are joined with
    ''' AndAlso, so ItemAt(0) is read only when the count is 1.
    ''' </summary>
    Private Sub addRiserBranchSetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles addRiserBranchSetToolStripMenuItem.Click
        If Me._sdoActivePage.Selection.Count = 1 _
            AndAlso Me._sdoActivePage.Selection.ItemAt(0).ShapeType = SdoShapeTypes.グループ _
            AndAlso Not Me._sdoActivePage.Selection.ItemAt(0).Tag Is Nothing _
            AndAlso TypeOf Me._sdoActivePage.Selection.ItemAt(0).Tag Is Riser Then
            '枝管の自動配管開始 add start 20140507
            Me._activeSystem.AutoCreateBranchedRiser(Me._sdoActivePage.Selection.ItemAt(0))
            '枝管の自動配管開始 add end 20140507
        Else
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.[枝管自動選択エラー]),
                           Application.ProductName,
                           MessageBoxButtons.OK,
                           MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Conversion is refused with a warning once the system tab control holds 99 or more pages.
    ''' Otherwise a ConvertTubing built from the root and the active system runs the schematic
    ''' conversion.
    ''' </summary>
    Private Sub toolConvertSchematicModeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles toolGenerateSchematicMenuItem.Click
        If Me.systemC1DockingTab.TabPages.Count >= 99 Then
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 44),
                           Application.ProductName,
                           MessageBoxButtons.OK,
                           MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim ct As New ConvertTubing(Me._root, Me._activeSystem)
        ct.ConvertSchematicSystem()
    End Sub
    Private Sub popupDebugToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles popupDebugToolStripMenuItem.Click

    End Sub

    ''' <summary>
    ''' When the active document changes, the capture text zoom combo selects the first item whose
    ''' ZoomValue, converted to Single, exactly equals the document's ratio. If no item matches, the
    ''' previous selection stays. The drawing mode indicator is refreshed in every case.
    ''' </summary>
    Private Sub _documents_ActiveItemChanged(sender As Object, e As EventArgs) Handles _documents.ActiveItemChanged
        For Each z As ZoomRatio In Me._captureModeTextZoomRatioToolStripComboBox.Items
            If Convert.ToSingle(z.ZoomValue) = Me._documents.ActiveItem.Properties.CaptureModeTextZoomRatio Then
                Me._captureModeTextZoomRatioToolStripComboBox.SelectedItem = z
                Exit For
            End If
        Next

        RefreshDrawingModeIndicator()
    End Sub

    ''' <summary>
    ''' On a floor change the page's action mode is reset and its undo buffers are cleared, so undo
    ''' does not reach edits made on another floor. The edit menu is refreshed after the clear so it
    ''' reflects the empty buffers. Each layer's status is then applied again by casting its key to
    ''' ReservedLayerKeys.
    ''' </summary>
    Private Sub _activeSystem_ActiveFloorChanged() Handles _activeSystem.ActiveFloorChanged
        If Me._sdoWrapper.ActivePage IsNot Nothing Then
            Me._sdoWrapper.ActivePage.ActionMode = SdoActionModes.None
            Me._sdoWrapper.ActivePage.UndoBuffers.Clear()
            RefreshEditMenuEnabled()
            For Each layer As SdoLayer In _sdoActivePage.Layers
                Me._sdoWrapper.SetlayerStatus(CType(layer.Key, ReservedLayerKeys), layer)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The button flips itself and then clicks the menu item. The menu item flips its own state and
    ''' copies it back to the button, so the final state always follows the menu item. For example,
    ''' with both unchecked the button becomes True, the menu item becomes True, the button is set
    ''' True and the background image is shown.
    ''' </summary>
    Private Sub viewBackgroundImageToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles viewBackgroundImageToolStripButton.Click
        Me.viewBackgroundImageToolStripButton.Checked = Not Me.viewBackgroundImageToolStripButton.Checked
        Me.viewBackgroundImageToolStripMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' The menu item's Checked value is the single source for the button state and for the
    ''' wrapper's ShowBackgroundImage.
    ''' </summary>
    Private Sub viewBackgroundImageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles viewBackgroundImageToolStripMenuItem.Click
        Me.viewBackgroundImageToolStripMenuItem.Checked = Not Me.viewBackgroundImageToolStripMenuItem.Checked
        Me.viewBackgroundImageToolStripButton.Checked = Me.viewBackgroundImageToolStripMenuItem.Checked
        Me._sdoWrapper.ShowBackgroundImage = Me.viewBackgroundImageToolStripMenuItem.Checked
    End Sub

    ''' <summary>
    ''' The origin can be toggled only in 平面図 mode with an active floor that has a page. In any
    ''' other case the button state is left unchanged. The sender is cast to ToolStripButton because
    ''' this handler is wired only to that button.
    ''' </summary>
    Private Sub _showOriginToolStripButton_Click(sender As Object, e As EventArgs) Handles showOriginToolStripButton.Click
        If Me._activeSystem Is Nothing _
            OrElse Me._activeSystem.DrawingMode <> DrawingModeKeys.平面図 _
            OrElse Me._activeSystem.ActiveFloor Is Nothing _
            OrElse Me._activeSystem.ActiveFloor.Page Is Nothing Then Exit Sub
        Dim btn As ToolStripButton = sender
        btn.Checked = Not btn.Checked
        Me._sdoWrapper.ShowOrigin = btn.Checked
    End Sub

    ''' <summary>
    ''' Forwards the popup command to the tool menu's schematic item, so both run the same limit
    ''' check and conversion.
    ''' </summary>
    Private Sub popupGenerateSchematicToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles popupGenerateSchematicToolStripMenuItem.Click
        Me.toolGenerateSchematicMenuItem.PerformClick()
    End Sub
End Class

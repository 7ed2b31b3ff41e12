' Responds to shapes being added to the active drawing page and keeps the system model, refresh
' flags and UI in step with them. The handler first scans the added shapes and flags accessories,
' pipeline polylines and up/down groups. For a paste, it selects the units that have no Master and
' opens the property view; if that view returns False it deletes them without leaving undo
' history, then returns early. Otherwise it recomputes refrigerant tubing, raises the refresh
' flags, runs AfterEditProcedure and shows notices or the renewal dialog by mode and unit group. A
' separate helper tests both ends of a line against mid-floor risers.
Partial Public Class PPGDSSdoWrapper_Drawing
    Inherits PPGDSSdoWrapper

#Region "Variables"

#End Region
#Region "Properties"

#End Region
#Region "Methods"
#Region "Events"
#Region "Objectイベント"

    Protected Overrides Sub _sdoActivePage_ShapeAdded(sender As Object, e As Belnedex.DrawingObjects.SdoShapesEventArgs) Handles _sdoActivePage.ShapeAdded
        ' These flags are filled in by the scan below and decide which refreshes and prompts
        ' follow.
        Dim accessoryAdded As Boolean = False
        Dim branchAdded As Boolean = False
        Dim upDownAdded As Boolean = False
        ' Only the paste branch sets this, so for any other action it stays None and the
        ' outdoor-unit notices and renewal block further down are skipped.
        Dim objectType As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None

        For Each shape As Belnedex.DrawingObjects.SdoShape In e.ShapeList
            ' Unit-layer images count as accessories here, and such shapes still reach the up/down
            ' test below.
            If shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.Unit AndAlso shape.ShapeType = Belnedex.DrawingObjects.SdoShapeTypes.イメージ Then
                accessoryAdded = True
            ElseIf shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.PipeLine Then
                If shape.ShapeType = Belnedex.DrawingObjects.SdoShapeTypes.ポリライン OrElse shape.ShapeType = Belnedex.DrawingObjects.SdoShapeTypes.直角ポリライン Then
                    branchAdded = True
                    ' Pipeline polylines skip the up/down test; other pipeline shapes still reach
                    ' it.
                    Continue For
                End If
            End If
            If shape.ShapeType = Belnedex.DrawingObjects.SdoShapeTypes.グループ AndAlso shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.HRBox AndAlso shape.Tag IsNot Nothing AndAlso TypeOf shape.Tag Is DocumentObjects.UpDown Then
                upDownAdded = True
            End If
        Next

        ' Selection is cleared so that it holds only the pasted units picked out below.
        If e.ActionType = Belnedex.DrawingObjects.ShapeEventActionTypes.Paste Then
            _sdoActivePage.Selection.Clear()
            For Each shape As Belnedex.DrawingObjects.SdoShape In e.ShapeList
                If (shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.Unit Or shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.IndoorUnit) AndAlso shape.ShapeType = Belnedex.DrawingObjects.SdoShapeTypes.イメージ Then
                    ' objectType comes from the first unit image in the list; later units do not
                    ' change it.
                    If objectType = PpgGlobalModule.ObjectTypeKeys.None Then objectType = PpgGlobalModule.GetObjectType(shape.Tag)
                    Dim u As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(shape.Tag)
                    Select Case u
                        Case PpgGlobalModule.ObjectTypeKeys.室内機
                            Dim indoorUnit As DocumentObjects.IndoorUnit = CType(shape.Tag, DocumentObjects.IndoorUnit)
                            ' Only units without a Master are selected and flagged; units with a
                            ' Master stay unselected.
                            If indoorUnit.Master Is Nothing Then
                                _sdoActivePage.Selection.Add(shape)
                                accessoryAdded = True
                            End If
                            ' In 平面図 mode connections are refreshed for each pasted indoor unit,
                            ' whether or not it was selected.
                            If _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                                _activeSystem.Connection.RefreshConnections()
                            End If
                        Case PpgGlobalModule.ObjectTypeKeys.室外機
                            Dim outdoorUnit As DocumentObjects.OutdoorUnit = CType(shape.Tag, DocumentObjects.OutdoorUnit)
                            If outdoorUnit.Master Is Nothing Then
                                _sdoActivePage.Selection.Add(shape)
                                accessoryAdded = True
                            End If
                            Dim divId As PpgGlobalModule.OutdoorUnitGroupKeys = outdoorUnit.MasterDivision.GroupKey
                            ' The switch prompt appears only for the four PAC_UX4 groups, in 国内
                            ' mode, for a document saved with the old extension, right after a
                            ' system load, while the new-branch flag is off.
                            If (divId = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_専用 OrElse divId = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_専用_リニューアル OrElse divId = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用 OrElse divId = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル) AndAlso _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso
                                _root.ActiveDocument.FilePath.EndsWith(DocumentObjects.Document.OldFileExtension) AndAlso _activeSystem.LoadSystemFlag AndAlso Not _activeSystem.UseNewBranchFlag Then
                                If MessageBox.Show("新分岐管（CZ-）に切り替えますか？", Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                                    _activeSystem.UseNewBranchFlag = True
                                    _activeSystem.Drawing.RefreshModelNumbers()
                                    _root.MainWindow.UpdateJointList()
                                End If
                                ' Clearing LoadSystemFlag whatever the answer means the prompt is
                                ' asked at most once per load.
                                _activeSystem.LoadSystemFlag = False
                            End If
                    End Select
                End If
            Next
            If _sdoActivePage.Selection.Count > 0 Then
                ' If ShowProperty returns False, the pasted selection is deleted while undo
                ' recording is off, and the last undo entry is then removed.
                If Not ShowProperty(Nothing) Then
                    _sdoActivePage.UndoBuffers.Enabled = False
                    _sdoActivePage.Delete()
                    _sdoActivePage.UndoBuffers.Enabled = True
                    _sdoActivePage.UndoBuffers.RemoveLast()
                End If
                _sdoActivePage.ActionMode = Belnedex.DrawingObjects.SdoActionModes.None
                If accessoryAdded Then
                    ' For a pasted indoor unit under a PAC_UX4 設備用 division, connections are
                    ' refreshed only when the set outdoor unit's UnitSize is 850 or more; 849
                    ' skips it.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso objectType = PpgGlobalModule.ObjectTypeKeys.室内機 AndAlso Not _activeSystem.OutdoorUnitDivision Is Nothing Then
                        Dim divid As PpgGlobalModule.OutdoorUnitGroupKeys = _activeSystem.OutdoorUnitDivision.GroupKey
                        If divid = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用 OrElse divid = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル Then
                            If Not _activeSystem.SetOutdoorUnit Is Nothing AndAlso _activeSystem.SetOutdoorUnit.UnitSize >= 850 Then
                                _activeSystem.Connection.RefreshConnections()
                            End If
                        End If
                    End If
                    OnRefreshToolBox()
                End If
                ' The paste path ends here, so none of the tubing, flag or notice steps below run
                ' for it.
                OnShapeSelected(sender, e)
                Return
            End If
        End If

        ' Reached for non-paste actions and for pastes where no unit was selected.
        If upDownAdded = True Then
            _activeSystem.RefreshConnectedUpDown()
        End If

        Select Case _inputMode
            Case PpgGlobalModule.InputModeTypes.冷媒配管, InputModeTypes.冷媒配管_フリー
                ' Shapes that undo or redo put back are not collected again, as in the schematic view:
                ' collecting would add an undo buffer in place of the redo history.
                If e.ActionType <> ShapeEventActionTypes.UndoRedo Then CollectPolygonShapes(_sdoActivePage.Shapes, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)
                ' Every tube's length is recomputed before RefreshResult, so the result reads the
                ' new lengths.
                For Each tube As DocumentObjects.Tube In _activeSystem.Tubes
                    tube.RefreshLength()
                Next
                _activeSystem.RefreshResult()

            Case InputModeTypes.操作配線

            Case InputModeTypes.電源配線

        End Select

        ' A one-shot flag: it is reset here and also ends the current drawing action mode.
        If _shapeAddChainStopFlg Then
            _shapeAddChainStopFlg = False
            _sdoActivePage.ActionMode = Belnedex.DrawingObjects.SdoActionModes.None
        End If
        ' The branch refresh is requested only when a pipeline polyline was added; the flags after
        ' it are raised on every pass through here.
        If branchAdded Then
            _refreshBranch = True
        End If
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            _refreshCleanlessPipingKit = True
        End If
        _refreshMainTubeSizeUp = True
        ' Shape order is collected before AfterEditProcedure runs.
        CollectShapeOrder(_sdoActivePage.Shapes)
        AfterEditProcedure(False, Nothing, Nothing)

        If accessoryAdded Then
            OnRefreshToolBox()
        End If

        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            Dim standaloneNoticeShown As Boolean = False
            If objectType = PpgGlobalModule.ObjectTypeKeys.室外機 And Not _activeSystem.OutdoorUnitDivision Is Nothing Then
                ' The group key here is read from the system, not from its OutdoorUnitDivision,
                ' which is only tested for Nothing.
                Dim divId As PpgGlobalModule.OutdoorUnitGroupKeys = _activeSystem.GroupKey
                If divId = OutdoorUnitGroupKeys.GHP_S1_エクセルプラス Or _
                   divId = OutdoorUnitGroupKeys.GHP_S3_エクセルプラス Or _
                   divId = OutdoorUnitGroupKeys.GHP_S3エクセルプラス_リニューアル Or _
                   divId = OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ Or _
                   divId = OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル Or _
                   divId = OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量 Or _
                   divId = OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル Or _
                   divId = OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル_リニューアル Or _
                   divId = OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル Then
                    ' The page is redrawn before the modal box so the new shape shows behind it.
                    _sdoActivePage.Draw()
                    ' The name defaults to エクセルプラス and becomes ハイパワープラス for the six GHP_U1 keys
                    ' listed below.
                    Dim typeName As String = "エクセルプラス"
                    Select Case divId
                        Case OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量, _
                            OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル
                            typeName = "ハイパワープラス"
                    End Select
                    MessageBox.Show("自立運転時の使用条件によって接続可能室内機ユニット型式・" & vbCrLf & _
                                    "容量・台数が異なります。" & vbCrLf & _
                                    "詳しくはシステム制限(" & typeName & ")を参照してください。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    standaloneNoticeShown = True
                End If
            End If

            ' The unit's Master comment is shown only when the standalone notice was not, so at
            ' most one of the two boxes appears.
            If objectType = PpgGlobalModule.ObjectTypeKeys.室外機 AndAlso Not standaloneNoticeShown Then
                Try
                    ' Any exception, for example from a missing Master or comment, is caught and
                    ' ignored, and then no message is shown.
                    Dim outdoorUnit As DocumentObjects.OutdoorUnit = _activeSystem.OutdoorUnits.Typical
                    If outdoorUnit.Master.Comment.Length > 0 Then
                        MessageBox.Show(outdoorUnit.Master.Comment.Replace("|", vbCrLf), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Catch ex As Exception
                End Try
            End If
        End If

        ' The renewal block runs only when the added shape count equals the system's outdoor unit
        ' count, for example 2 shapes for 2 units.
        If _root.RenewalSupported AndAlso (objectType = PpgGlobalModule.ObjectTypeKeys.室外機 And Not _activeSystem.OutdoorUnitDivision Is Nothing) AndAlso _
            e.ShapeList.Count = _activeSystem.OutdoorUnits.Count Then
            If _activeSystem.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                _root.MainWindow.RenewalToolSeparator.Visible = True
                _root.MainWindow.RenewalInfoMenuItem.Visible = True
                ' The renewal menu is shown or hidden by operation mode; the dialog itself also
                ' depends on the NotShowRenewalInfo setting.
                If _root.AppConfig.NotShowRenewalInfo = False Then
                    _sdoActivePage.Draw()
                    Dim renewalInfoDialog As DialogObjects.RenewalInfoDialog = New DialogObjects.RenewalInfoDialog(_root)
                    renewalInfoDialog.StartPosition = FormStartPosition.Manual
                    ' Centres the dialog on the main window: Left 100, Width 1000 and dialog width
                    ' 400 give 100 + 600 \ 2 = 400.
                    renewalInfoDialog.Left = _root.MainWindow.Left + (_root.MainWindow.Width - renewalInfoDialog.Width) \ 2
                    renewalInfoDialog.Top = _root.MainWindow.Top + (_root.MainWindow.Height - renewalInfoDialog.Height) \ 2
                    renewalInfoDialog.Owner = _root.MainWindow
                    ' Show, not ShowDialog, so the handler goes on while the dialog is open.
                    renewalInfoDialog.Show()
                End If
            Else
                _root.MainWindow.RenewalToolSeparator.Visible = False
                _root.MainWindow.RenewalInfoMenuItem.Visible = False
            End If
        End If

        If _root.HRBoxSupported Then
            CheckFraudConnect()
        End If

        ' Selection handlers run last, after all refreshes and notices.
        OnShapeSelected(sender, e)
    End Sub

#End Region
#Region "DrawingObjectイベント"

#End Region
#End Region

    ''' <summary>
    ''' Returns False when the line has no vertices, or when either endpoint lies on an
    ''' Accessories-layer shape whose top-level tag is a Riser in 中間階 state; otherwise True.
    ''' </summary>
    Private Function CheckTubeAndRiserConnectionCheck(lineShape As Belnedex.DrawingObjects.SdoShape) As Boolean
        Dim Judg As Boolean = True
        If lineShape.Vertexes.Count > 0 Then
            Dim LoopCount As Integer = 0
            ' At most two passes: the first takes vertex 0, the second the last vertex, so a
            ' single-vertex line checks the same point twice.
            Do
                Dim SdoPoint As Belnedex.DrawingObjects.SdoPoint = _
                lineShape.Vertexes.Item(If(LoopCount = 0, 0, lineShape.Vertexes.Count - 1))
                Dim EndRiser As Belnedex.DrawingObjects.SdoShape = SearchSdoShapeEx(Me._sdoActivePage, _
                                SdoPoint, PpgGlobalModule.ReservedLayerKeys.Accessories, Nothing, Nothing)
                If Not EndRiser Is Nothing Then
                    If EndRiser.TopMost.Tag IsNot Nothing AndAlso TypeOf EndRiser.TopMost.Tag Is DocumentObjects.Riser Then
                        Dim Riser As DocumentObjects.Riser = EndRiser.TopMost.Tag
                        If Riser.State = DocumentObjects.RiserStateKeys.中間階 Then
                            ' A temporary red copy of the riser on the UserInterface layer marks
                            ' it while the message is shown, and is removed right after.
                            Dim dummyShape As Belnedex.DrawingObjects.SdoPolylineShape = _sdoActivePage.Shapes.AddPolyline(PpgGlobalModule.ReservedLayerKeys.UserInterface)
                            dummyShape.Import(EndRiser)
                            dummyShape.LineColor = Drawing.Color.Red
                            dummyShape.Refresh()
                            _sdoActivePage.Draw()
                            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 23), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            _sdoActivePage.Shapes.Remove(dummyShape, True)
                            Judg = False
                            ' Stops at the first offending end, so the message is shown no more
                            ' than once.
                            Exit Do
                        End If
                    End If

                End If
                LoopCount = LoopCount + 1
                If LoopCount > 1 Then Exit Do
            Loop
        Else
            Judg = False
        End If
        CheckTubeAndRiserConnectionCheck = Judg
    End Function
#End Region

End Class

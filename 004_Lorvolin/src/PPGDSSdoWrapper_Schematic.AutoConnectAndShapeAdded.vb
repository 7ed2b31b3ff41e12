' Adds the schematic's follow-up work after shapes are added to the active page: short drop lines
' from new horizontal segments to nearby unit symbols, the lead-out polyline of a link system, and
' the page's ShapeAdded and ActionModeChanged handlers. The ShapeAdded handler is the entry point.
' On a paste that selects symbols, it shows their properties and returns early. Otherwise, except
' for undo or redo, it calls the tube or control wire auto-creation for the current input mode and
' collects polygons on that mode's layer. It then raises the class's _refresh flags, runs
' AfterEditProcedure and shows mode-dependent messages and dialogs. Both auto-creation methods add
' shapes to the same page collection they scan and record each addition in the page's active undo
' buffer.
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DialogObjects

Partial Public Class PPGDSSdoWrapper_Schematic
    Inherits PPGDSSdoWrapper

#Region "プロパティ"

#End Region

#Region "アプリケーション定義オブジェクト"

#End Region

#Region "コンストラクタ/デストラクタ"

#End Region

#Region "データ処理"

#End Region

#Region "描画処理"
#Region "図面オブジェクト作成・取得"

    '''=========================================================================
    ''' <summary>ユニットコネクトチューブの自動作成を行います。</summary>
    ''' <param name="shapes">追加した図面図形</param>
    '''=========================================================================
    Protected Overrides Sub AutoCreateUnitConnectTube(ByVal shapes As SdoShapeList)
        ' Extension runs only while the active system has no triple branches; with any, the added
        ' shapes are left as drawn.
        If _activeSystem.TripleBranches.Count = 0 Then
            'チューブの水平直線の下に室外機があるか確認し、あればチューブを延長
            For Each ssh As SdoShape In shapes
                ' Only right-angle polylines among the added shapes are examined; other shape
                ' types fall through the Select Case untouched.
                Select Case ssh.ShapeType
                    Case SdoShapeTypes.直角ポリライン
                        '冷媒チューブ配管
                        Dim tsh As SdoPolylineShape = CType(ssh, SdoPolylineShape)
                        ' A polyline with n vertices gives n-1 segments, and one with fewer than
                        ' two vertices gives none; only segments whose two ends share exactly the
                        ' same Y go on to the unit search.
                        For i As Integer = 0 To tsh.Vertexes.Count - 2
                            If tsh.Vertexes.Item(i).Y = tsh.Vertexes.Item(i + 1).Y Then
                                'チューブの直線部分の下に室外機がいないかを探す
                                Dim flag As Boolean
                                ' The page scan is repeated after each added tube and ends only
                                ' when a full pass adds nothing.
                                Do
                                    flag = False

                                    For Each sh As SdoShape In _sdoActivePage.Shapes
                                        If sh.LayerKey = ReservedLayerKeys.SymbolTubingUnit And sh.ShapeType = SdoShapeTypes.イメージ Then
                                            ' And binds tighter than Or, so this reads as the
                                            ' pin's X lying between the two segment ends in either
                                            ' order; a segment drawn right to left matches as well
                                            ' as one drawn left to right.
                                            If sh.Pin.X >= tsh.Vertexes.Item(i).X And sh.Pin.X <= tsh.Vertexes.Item(i + 1).X Or
                                                sh.Pin.X <= tsh.Vertexes.Item(i).X And sh.Pin.X >= tsh.Vertexes.Item(i + 1).X Then
                                                Select Case GetObjectType(sh.Tag)
                                                    Case ObjectTypeKeys.室外機, ObjectTypeKeys.室内機
                                                        Dim fl As Boolean = False
                                                        ' The side test depends on the unit kind: an outdoor
                                                        ' unit needs a larger Y than the segment, an indoor
                                                        ' unit a smaller one.
                                                        If GetObjectType(sh.Tag) = ObjectTypeKeys.室外機 Then
                                                            fl = tsh.Vertexes.Item(i).Y < sh.Pin.Y      '室外機
                                                        Else
                                                            fl = tsh.Vertexes.Item(i).Y > sh.Pin.Y      '室内機
                                                        End If

                                                        'チューブ直線部分と室外機間の距離が'近かったら
                                                        If fl And SdoTools.GetDistanceLineAndPoint(tsh.Vertexes.Item(i), tsh.Vertexes.Item(i + 1), sh.Pin) <= 90.0R Then
                                                            'チューブを室外機まで延長
                                                            Dim pt1 As SdoPoint = New SdoPoint(sh.Pin.X, tsh.Vertexes.Item(i).Y)
                                                            ' pt1 is the point on the segment's line at the
                                                            ' pin's X. Example: segment (100,200)-(400,200) and
                                                            ' an outdoor pin at (250,260) pass the X test and
                                                            ' 200 < 260; if the distance is within 90, pt1 is
                                                            ' (250,200) and the drop runs to (250,260). A pin
                                                            ' already on the segment's Y equals pt1, so no
                                                            ' zero-length tube is made.
                                                            If Not sh.Pin.Identical(pt1) Then
                                                                'チューブの下が配線だらけの事があるので冷媒チューブの配線だけに・・・
                                                                Dim line_over_flag As Boolean = False
                                                                ' Every refrigerant tubing polyline on the page is
                                                                ' checked for a segment that SpgIsLineOverlapped
                                                                ' finds overlapping pt1-pin. One overlap skips this
                                                                ' unit, so an existing drop is not doubled, while
                                                                ' wiring on other layers does not block it.
                                                                For Each acp_line_sh As SdoShape In _sdoActivePage.Shapes
                                                                    If acp_line_sh.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso
                                                                        acp_line_sh.ShapeType = SdoShapeTypes.直角ポリライン Then
                                                                        Dim acp_line_psh As SdoPolylineShape = CType(acp_line_sh, SdoPolylineShape)
                                                                        For ci As Integer = 0 To acp_line_psh.Vertexes.Count - 2
                                                                            Dim vtx0 As SdoPoint = acp_line_psh.Vertexes.Item(ci)
                                                                            Dim vtx1 As SdoPoint = acp_line_psh.Vertexes.Item(ci + 1)
                                                                            If SpgIsLineOverlapped(pt1, sh.Pin, acp_line_psh.Vertexes.Item(ci), acp_line_psh.Vertexes.Item(ci + 1)) = True Then
                                                                                line_over_flag = True
                                                                                ' Exit For leaves only this polyline's segment loop;
                                                                                ' the outer loop still visits the remaining page
                                                                                ' shapes with line_over_flag already True.
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                    End If
                                                                Next

                                                                If line_over_flag = False Then
                                                                    ' The new two-vertex polyline is created in the
                                                                    ' page's shape collection with InputModeTypes.None
                                                                    ' and entered as an Add in the active undo buffer.
                                                                    Dim tpl As SdoPolylineShape = SpgAddSdoPolylineShape(_sdoActivePage.Shapes, InputModeTypes.None, 0)
                                                                    tpl.Vertexes.Add(pt1)
                                                                    tpl.Vertexes.Add(sh.Pin)
                                                                    tpl.Refresh()
                                                                    _sdoActivePage.UndoBuffers.ActiveItem.AddShape(SdoUndoActionTypes.Add, tpl.Key, False, False)

                                                                    flag = True
                                                                    ' The page's shape collection has just grown, so the
                                                                    ' jump leaves the For Each at once and Loop While
                                                                    ' flag restarts the scan from the first page shape.
                                                                    GoTo SkipCreateTube
                                                                End If
                                                            End If
                                                        End If
                                                End Select
                                            End If
                                        End If
                                    Next
SkipCreateTube:
                                Loop While flag
                            End If
                        Next
                End Select
            Next
        End If
    End Sub

    '''=========================================================================
    ''' <summary>ユニットコネクト操作配線の自動作成を行います。</summary>
    ''' <param name="shapes">追加した図面図形</param>
    '''=========================================================================
    Protected Overrides Sub AutoCreateUnitConnectControlWire(ByVal shapes As SdoShapeList)
        '追加した直線が室外機とか室内機の図形にぶつかったら、操作配線にしてしまう

        For Each ssh As SdoShape In shapes
            Select Case ssh.ShapeType
                Case SdoShapeTypes.直角ポリライン
                    ' Follows AutoCreateUnitConnectTube, with three differences: it runs whatever
                    ' the triple branch count is, checks overlaps only against the control wiring
                    ' layer, and creates the drop in the 操作配線 input mode.
                    Dim tsh As SdoPolylineShape = CType(ssh, SdoPolylineShape)
                    For i As Integer = 0 To tsh.Vertexes.Count - 2
                        If tsh.Vertexes.Item(i).Y = tsh.Vertexes.Item(i + 1).Y Then
                            'ラインの下に室外機がいないかを探す
                            Dim flag As Boolean
                            Do
                                flag = False

                                For Each sh As SdoShape In _sdoActivePage.Shapes
                                    If sh.LayerKey = ReservedLayerKeys.SymbolTubingUnit And sh.ShapeType = SdoShapeTypes.イメージ Then
                                        ' Unlike the tube version, the unit's X is not tested
                                        ' against the segment's span here; only the side test and
                                        ' the 90 distance limit decide.
                                        Select Case GetObjectType(sh.Tag)
                                            Case ObjectTypeKeys.室外機, ObjectTypeKeys.室内機
                                                Dim fl As Boolean = False
                                                If GetObjectType(sh.Tag) = ObjectTypeKeys.室外機 Then
                                                    fl = tsh.Vertexes.Item(i).Y < sh.Pin.Y      '室外機
                                                Else
                                                    fl = tsh.Vertexes.Item(i).Y > sh.Pin.Y      '室内機
                                                End If

                                                'ライン直線部分と室外機間の距離が近かったら
                                                If fl And SdoTools.GetDistanceLineAndPoint(tsh.Vertexes.Item(i), tsh.Vertexes.Item(i + 1), sh.Pin) <= 90.0R Then
                                                    'ラインを室外機まで延長
                                                    Dim pt1 As SdoPoint = New SdoPoint(sh.Pin.X, tsh.Vertexes.Item(i).Y)
                                                    ' Example: segment (0,500)-(300,500) and an indoor
                                                    ' pin at (120,440) pass the side test since 500 >
                                                    ' 440; within the distance limit, the drop runs from
                                                    ' (120,500) to (120,440).
                                                    If Not sh.Pin.Identical(pt1) Then
                                                        '操作配線だけを確認する
                                                        Dim line_over_flag As Boolean = False
                                                        For Each acp_line_sh As SdoShape In _sdoActivePage.Shapes
                                                            If acp_line_sh.LayerKey = ReservedLayerKeys.ControlWiring AndAlso
                                                                acp_line_sh.ShapeType = SdoShapeTypes.直角ポリライン Then
                                                                Dim acp_line_psh As SdoPolylineShape = CType(acp_line_sh, SdoPolylineShape)
                                                                For ci As Integer = 0 To acp_line_psh.Vertexes.Count - 2
                                                                    Dim vtx0 As SdoPoint = acp_line_psh.Vertexes.Item(ci)
                                                                    Dim vtx1 As SdoPoint = acp_line_psh.Vertexes.Item(ci + 1)
                                                                    If SpgIsLineOverlapped(pt1, sh.Pin, acp_line_psh.Vertexes.Item(ci), acp_line_psh.Vertexes.Item(ci + 1)) = True Then
                                                                        line_over_flag = True
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            End If
                                                        Next

                                                        If line_over_flag = False Then

                                                            ' After the drop is added and recorded for undo, the
                                                            ' jump restarts the page scan as in the tube
                                                            ' version.
                                                            Dim tpl As SdoPolylineShape = SpgAddSdoPolylineShape(_sdoActivePage.Shapes, InputModeTypes.操作配線, 0)
                                                            tpl.Vertexes.Add(pt1)
                                                            tpl.Vertexes.Add(sh.Pin)
                                                            tpl.Refresh()
                                                            _sdoActivePage.UndoBuffers.ActiveItem.AddShape(SdoUndoActionTypes.Add, tpl.Key, False, False)

                                                            flag = True
                                                            GoTo SkipCreateTube
                                                        End If
                                                    End If
                                                End If
                                        End Select
                                    End If
                                Next
SkipCreateTube:
                            Loop While flag
                        End If
                    Next
            End Select
        Next

    End Sub

#End Region

#Region "イベント処理"

    '''=========================================================================
    ''' <summary>指定された図形をリンク系統の図形として設定します。</summary>
    '''=========================================================================
    Protected Overrides Sub RefreshLinkSystemShape(ByVal ls As Lorvolin.DocumentObjects.LinkSystem, ByVal shape As Belnedex.DrawingObjects.SdoShape, ByVal basePt As Belnedex.DrawingObjects.SdoPoint)
        ' spt is a new point, so the Offset calls below move it and not basePt. s mirrors the
        ' shape: Direction 0 runs it toward smaller X, any other value toward larger X.
        Dim spt As New SdoPoint(basePt.X, basePt.Y)
        Dim s As Double = If(ls.Direction = 0, -1, 1)

        ' The old vertices are replaced by three adds of spt: at basePt, after a move of 30*s
        ' across and 30 in Y, then after a further 50*s across. With basePt (100,100) and
        ' Direction 0, spt is at (100,100), (70,130) and (20,130) at the three adds.
        shape.Vertexes.Clear()
        shape.Vertexes.Add(spt)
        spt.Offset(30 * s, 30)
        shape.Vertexes.Add(spt)
        spt.Offset(50 * s, 0)
        shape.Vertexes.Add(spt)
        shape.Refresh()

        ' Once the geometry is set, the shape is initialized as control wiring. The link system
        ' and the shape then refer to each other through ls.Shape and shape.Tag, and the CType
        ' fails unless shape is a polyline shape.
        Me.InitializeSpgSdoPolylineShape(shape, InputModeTypes.操作配線, 0)
        ls.Shape = CType(shape, Belnedex.DrawingObjects.SdoPolylineShape)
        shape.Tag = ls
    End Sub

    ''' <summary>
    ''' Passes the page's action mode change on to OnActionModeChanged with the same sender and
    ''' arguments.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_ActionModeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _sdoActivePage.ActionModeChanged
        OnActionModeChanged(sender, e)
    End Sub

    Protected Overrides Sub _sdoActivePage_ShapeAdded(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoShapesEventArgs) Handles _sdoActivePage.ShapeAdded
        ' objectType is assigned only in the paste branch, from the first unit or controller image
        ' found. In every other case it stays None, so the outdoor-unit checks further down cannot
        ' pass.
        Dim refreshToolBox As Boolean = False
        Dim hasBranch As Boolean = False
        Dim objectType As ObjectTypeKeys = ObjectTypeKeys.None

        ' Unit images on the tubing-unit layer call for a toolbox redraw, and refrigerant tubing
        ' polylines for a branch refresh later.
        For Each sh As SdoShape In e.ShapeList
            If sh.LayerKey = ReservedLayerKeys.SymbolTubingUnit AndAlso sh.ShapeType = SdoShapeTypes.イメージ Then
                refreshToolBox = True
            ElseIf sh.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso sh.ShapeType = SdoShapeTypes.直角ポリライン Then
                hasBranch = True
            End If
        Next

        ' A paste replaces the selection with pasted symbols that need their properties set.
        ' Outdoor, indoor and adaptor symbols are selected only when their tag has no Master,
        ' while the five controller kinds are always selected.
        If e.ActionType = ShapeEventActionTypes.Paste Then
            'コピーの場合は必要な要素を選択状態にする
            _sdoActivePage.Selection.Clear()
            For Each sh As SdoShape In e.ShapeList
                If (sh.LayerKey = ReservedLayerKeys.SymbolTubingUnit Or sh.LayerKey = ReservedLayerKeys.SymbolControlUnit) AndAlso
                    sh.ShapeType = SdoShapeTypes.イメージ Then
                    ' Only the first matching shape sets objectType, even when later shapes are of
                    ' another kind.
                    If objectType = ObjectTypeKeys.None Then
                        objectType = GetObjectType(sh.Tag)
                    End If
                    Select Case GetObjectType(sh.Tag)
                        Case ObjectTypeKeys.室外機
                            Dim ouTag As OutdoorUnit = CType(sh.Tag, OutdoorUnit)
                            If ouTag.Master Is Nothing Then
                                _sdoActivePage.Selection.Add(sh)
                                refreshToolBox = True
                            End If

                            Select Case ouTag.MasterDivision.GroupKey
                                Case 90 To 93
                                    ' For outdoor groups 90 to 93, the user is asked whether to
                                    ' switch to the new branch pipes only in 国内 mode, for a
                                    ' document with the old file extension, while LoadSystemFlag
                                    ' is set and the new branch pipes are not yet in use. Yes sets
                                    ' the flag and refreshes model numbers and the joint list.
                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso
                                        _root.ActiveDocument.FilePath.EndsWith(Document.OldFileExtension) AndAlso
                                        _activeSystem.LoadSystemFlag AndAlso _activeSystem.UseNewBranchFlag = False Then

                                        If MessageBox.Show("新分岐管（CZ-）に切り替えますか？", Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                                            _activeSystem.UseNewBranchFlag = True
                                            _activeSystem.Drawing.RefreshModelNumbers()
                                            _root.MainWindow.UpdateJointList()
                                        End If
                                        ' LoadSystemFlag is cleared whatever the answer, so the
                                        ' question does not come back until that flag is set
                                        ' again.
                                        _activeSystem.LoadSystemFlag = False
                                    End If
                            End Select
                        Case ObjectTypeKeys.室内機
                            Dim iuTag As IndoorUnit = CType(sh.Tag, IndoorUnit)
                            If iuTag.Master Is Nothing Then
                                _sdoActivePage.Selection.Add(sh)
                                refreshToolBox = True
                            End If
                        Case ObjectTypeKeys.コントローラアダプタ
                            Dim caTag As ControllerAdaptor = CType(sh.Tag, ControllerAdaptor)
                            If caTag.Master Is Nothing Then
                                _sdoActivePage.Selection.Add(sh)
                                refreshToolBox = True
                            End If
                        Case ObjectTypeKeys.インテリジェントコントローラ, ObjectTypeKeys.マルチコントローラ, ObjectTypeKeys.システムコントローラ,
                            ObjectTypeKeys.通信アダプタ, ObjectTypeKeys.ONOFF集中コントローラ
                            _sdoActivePage.Selection.Add(sh)
                            refreshToolBox = True
                        Case Else
                            ' Continue For skips other object types; as the Select is the loop's
                            ' last statement, this changes nothing.
                            Continue For
                    End Select
                End If
            Next
            ' With at least one symbol selected, the paste is settled here and the handler
            ' returns, so the auto-creation, refresh flags and AfterEditProcedure below do not run
            ' for it. A paste that selects nothing falls through to the normal path.
            If Not _sdoActivePage.Selection.Count <= 0 Then
                ' If ShowProperty returns False, the selection is deleted with undo recording off,
                ' and RemoveLast drops the last undo buffer so the cancelled paste leaves no undo
                ' entry.
                If ShowProperty(Nothing) = False Then
                    _sdoActivePage.UndoBuffers.Enabled = False
                    _sdoActivePage.Delete()
                    _sdoActivePage.UndoBuffers.Enabled = True
                    _sdoActivePage.UndoBuffers.RemoveLast()
                End If

                _sdoActivePage.ActionMode = SdoActionModes.None

                If refreshToolBox Then
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        ' In 国内 mode, a paste whose first symbol is an indoor unit refreshes
                        ' connections only for the two PAC_UX4_設備用 groups, and only when the set
                        ' outdoor unit's UnitSize is 850 or more; 849 does not trigger it.
                        If objectType = ObjectTypeKeys.室内機 Then
                            If _activeSystem.OutdoorUnitDivision IsNot Nothing Then
                                Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                                    Case OutdoorUnitGroupKeys.PAC_UX4_設備用, OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                                        If _activeSystem.SetOutdoorUnit IsNot Nothing Then
                                            If _activeSystem.SetOutdoorUnit.UnitSize >= 850 Then
                                                _activeSystem.Connection.RefreshConnections()
                                            End If
                                        End If
                                End Select
                            End If
                        End If
                    End If
                    OnRefreshToolBox()
                End If
                ' The selection change is reported before returning, as at the end of the normal
                ' path.
                OnShapeSelected(sender, e)
                Return
            End If
        End If
        ' Shapes that undo or redo put back get no new tubes and are not collected again, as in
        ' ShapeDeleted: collecting would add an undo buffer in place of the redo history.
        If Not e.ActionType = ShapeEventActionTypes.UndoRedo Then
            ' The input mode picks the work. Refrigerant tubing gets drop tubes and then polygon
            ' collection on its layer, and control wiring does the same for its own layer. Power
            ' wiring gets collection and decoration only when power wiring is supported; any other
            ' mode goes straight to the decoration below.
            Select Case Me._inputMode
                Case InputModeTypes.冷媒配管
                    '室外機を新規に描画した場合のチューブ自動生成
                    Me.AutoCreateUnitConnectTube(e.ShapeList)
                    Me.CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)

                Case InputModeTypes.操作配線
                    Me.AutoCreateUnitConnectControlWire(e.ShapeList)
                    Me.CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.ControlWiring, Nothing, Nothing, False)

                Case InputModeTypes.電源配線
                    If _root.PowerWiringSupported Then
                        Me.CollectPolygonShapes(_sdoActivePage.Shapes, ReservedLayerKeys.PowerSupplyWiring, Nothing, Nothing, False)
                        'システム毎の電源配線オブジェクト補正
                        _activeSystem.Drawing.RefreshPowerSupplyWiringDecoration()
                    End If
            End Select

            '操作配線装飾点の再生成　メニュー:「操作配線の表示」
            If Not _activeSystem Is Nothing Then
                ' Control wiring decoration points are rebuilt after every addition other than
                ' undo or redo, whatever the input mode, when a system is active.
                _activeSystem.Drawing.RefreshControlWiringDecoration()
            End If
        End If
        ' _shapeAddChainStopFlg is one-shot: it is cleared here after ending the action mode for
        ' this one addition.
        If _shapeAddChainStopFlg Then
            _shapeAddChainStopFlg = False
            _sdoActivePage.ActionMode = SdoActionModes.None
        End If

        ' These flags are only set to True here and raised before AfterEditProcedure runs.
        ' hasBranch alone decides the branch flag, and the cleanless piping kit flag is set only
        ' in 国内 mode.
        If hasBranch Then _refreshBranch = True
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then _refreshCleanlessPipingKit = True

        Me.AfterEditProcedure(False, Nothing, Nothing)

        ' On the normal path the toolbox is redrawn after AfterEditProcedure, not before it as on
        ' the paste path.
        If refreshToolBox Then
            'ツールボックス描画を呼出
            OnRefreshToolBox()
        End If

        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' For the GHP groups listed, the page is redrawn before the modal message. The GoTo
            ' after it skips the master comment below, so these groups never show both.
            If objectType = ObjectTypeKeys.室外機 And Not _activeSystem.OutdoorUnitDivision Is Nothing Then
                Select Case _activeSystem.GroupKey
                    Case OutdoorUnitGroupKeys.GHP_S1_エクセルプラス, OutdoorUnitGroupKeys.GHP_S3_エクセルプラス, OutdoorUnitGroupKeys.GHP_S3エクセルプラス_リニューアル,
                         OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量,
                         OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル
                        _sdoActivePage.Draw()
                        Dim msg As String = "エクセルプラス"
                        ' msg starts as エクセルプラス and is switched only for the six U1 groups.
                        Select Case _activeSystem.GroupKey
                            Case OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量,
                                 OutdoorUnitGroupKeys.GHP_U1ハイパワープラスマルチ_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラスシングル_リニューアル, OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル
                                msg = "ハイパワープラス"
                        End Select

                        MessageBox.Show("自立運転時の使用条件によって接続可能室内機ユニット型式・" & vbCrLf & _
                            "容量・台数が異なります。" & vbCrLf & "詳しくはシステム制限(" & msg & ")を参照してください。", _
                            Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                        GoTo OutdoorUnitCommentProcessingComplete

                End Select
            End If

            ' The typical outdoor unit's master comment is shown with each | turned into a line
            ' break. An empty comment shows nothing, and any exception, such as one from a missing
            ' typical unit or master, is swallowed.
            If objectType = ObjectTypeKeys.室外機 Then
                Try
                    Dim ou As OutdoorUnit = _activeSystem.OutdoorUnits.Typical

                    If ou.Master.Comment.Length > 0 Then
                        MessageBox.Show(ou.Master.Comment.Replace("|", vbCrLf), _
                            Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Catch ex As Exception
                End Try
            End If
OutdoorUnitCommentProcessingComplete:

            If _inputMode = InputModeTypes.冷媒配管 Then
                Dim errorCount As Integer = _activeSystem.ErrorLists.Count
            End If
        End If

        ' 海外版 mode redraws the information layer in normal mode and updates the tube information
        ' on every addition.
        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            _activeSystem.Drawing.RefreshInformationLayer(SdoWrapperActionModeKeys.Normal)
            _root.MainWindow.UpdateTubeInfo()
        End If

        If _root.RenewalSupported Then
            If objectType = ObjectTypeKeys.室外機 And Not _activeSystem.OutdoorUnitDivision Is Nothing Then
                ' The renewal step needs the added shape count to equal the system's outdoor unit
                ' count, e.g. two added shapes with two outdoor units in the system. In リニューアル
                ' operation mode the renewal menu items are shown; otherwise they are hidden.
                If e.ShapeList.Count = _activeSystem.OutdoorUnits.Count Then
                    If _activeSystem.OperationMode = OperationModeKeys.リニューアル Then
                        _root.MainWindow.RenewalToolSeparator.Visible = True
                        _root.MainWindow.RenewalInfoMenuItem.Visible = True

                        If _root.AppConfig.NotShowRenewalInfo = False Then
                            _sdoActivePage.Draw()
                            Dim RenewalInfo As New RenewalInfoDialog(_root)
                            RenewalInfo.StartPosition = FormStartPosition.Manual
                            ' The dialog is centred on the main window with integer division: a
                            ' main window with Left 100 and Width 1200 and a dialog 400 wide gives
                            ' 100 + 800 \ 2 = 500. Show opens it modeless, owned by the main
                            ' window.
                            RenewalInfo.Left = _root.MainWindow.Left + (_root.MainWindow.Width - RenewalInfo.Width) \ 2
                            RenewalInfo.Top = _root.MainWindow.Top + (_root.MainWindow.Height - RenewalInfo.Height) \ 2
                            RenewalInfo.Owner = _root.MainWindow
                            RenewalInfo.Show()
                        End If
                    Else
                        _root.MainWindow.RenewalToolSeparator.Visible = False
                        _root.MainWindow.RenewalInfoMenuItem.Visible = False
                    End If
                End If
            End If
        End If

        ' CheckFraudConnect runs only when HR box support is on, after all other processing and
        ' before the final selection report.
        If _root.HRBoxSupported Then
            CheckFraudConnect()
        End If

        OnShapeSelected(sender, e)

    End Sub

#End Region


#End Region

End Class

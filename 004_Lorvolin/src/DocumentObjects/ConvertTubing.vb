' Builds a schematic-mode tubing system from a drawing-mode one. ConvertSchematicSystem checks the
' source's errors, creates the target system and its page through CreateSystem, then picks a
' layout routine by outdoor-unit group key and unit size. The layout routines walk the source tube
' graph, with ObjectNextItem skipping risers and up/down pieces. They place copied units and
' fittings through ImportObject and draw tubes as right-angle polylines through DrawLine on a
' 200-unit grid. ImportObject and DrawLine fill the shared unit and tube-pair lists that
' ConvertSchematicSystem reads afterwards, and a layout that throws is replaced by
' AfterErrorInstalled's row placement.
Imports System.Drawing
Imports System.Windows.Forms

Namespace DocumentObjects
    ''' <summary>
    ''' One instance converts the source system given to the constructor. ConvertSchematicSystem is
    ''' the only public method besides the constructor, and each call adds a new schematic system to
    ''' the active document. _tubePairList is cleared at the start of each call, while the two unit
    ''' lists keep their entries between calls.
    ''' </summary>
    Public Class ConvertTubing
        ''' <summary>ルートオブジェクト</summary>
        Protected _root As Root = Nothing
        ''' <summary>図面の二次元の配管系統</summary>
        Protected _ts_Drawing As TubingSystem = Nothing
        ''' <summary>系統図の配管系統</summary>
        Protected _ts_Schematic As TubingSystem = Nothing
        ''' <summary>
        ''' Maps each tube that DrawLine adds to the schematic to the scratch copy of its drawing
        ''' tube, which ObjectNextItem may have extended with riser lengths and valve data. The
        ''' size-up loop at the end of ConvertSchematicSystem reads this map to pass a nonzero
        ''' SizeUpIndex from the copy to the schematic tube.
        ''' </summary>
        Protected _tubePairList As Dictionary(Of Tube, Tube) = Nothing


        ''' <summary>
        ''' Maps a sorted key to an outdoor-unit Key and is filled by ImportObject. The sorted key
        ''' is the drawing unit's IndexOf + 1, bumped upward until it is free. Its Values are
        ''' enumerated in ascending key order when ConvertSchematicSystem re-adds the schematic
        ''' outdoor units.
        ''' </summary>
        Private _outdoorUnitList As SortedList(Of Integer, Integer)
        ''' <summary>
        ''' Works like _outdoorUnitList, but for indoor units, keyed by the drawing unit's Order
        ''' (bumped upward on collision), with the unit's Key as the value.
        ''' </summary>
        Private _indoorUnitList As SortedList(Of Integer, Integer)

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="root"></param>
        ''' <param name="ts">変換元の配管系統</param>
        Public Sub New(ByVal root As Root, ByVal ts As TubingSystem)
            ' Stores references only. _ts_Schematic stays Nothing until CreateSystem runs inside
            ' ConvertSchematicSystem, so no layout routine can work before that call.
            _root = root
            _ts_Drawing = ts

            _outdoorUnitList = New SortedList(Of Integer, Integer)
            _indoorUnitList = New SortedList(Of Integer, Integer)

            _tubePairList = New Dictionary(Of Tube, Tube)
        End Sub

        ''' <summary>
        ''' 図面オブジェクトから系統オブジェクトを生成する
        ''' </summary>
        Public Sub ConvertSchematicSystem()
            ' Conversion is refused when the source has a wiring or tube-connection error or no
            ' tubes at all. The warning joins the system's Text with text number 7283 from the
            ' text manager, and nothing is created.
            If Not ErrorCheck() Then
                MessageBox.Show(_ts_Drawing.Text & vbCrLf & _root.TextManager.GetText(7283), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Cleared before any DrawLine call so that pairs from an earlier conversion on this
            ' instance never reach the size-up loop.
            _tubePairList.Clear()

            '系統を作成する
            Call CreateSystem()

            ' Layout origin: x starts at column 100 and y at the middle of the last canvas block
            ' of the new system. Example: CanvasBlockCount 3 gives y = 2 * 200 + 100 = 500. Grid
            ' steps are 200, so one unit column is 200 wide.
            Dim xPoint As Double = 100
            Dim yPoint As Double = (_ts_Schematic.CanvasBlockCount - 1) * 200 + 100
            Dim beforeCount As Integer
            Dim afterCount As Integer
            Dim workDrawMode As PpgGlobalModule.InputModeTypes

            ' Any exception from a layout routine is caught here, including the bare Throw New
            ' Exception used for shapes they cannot handle. AfterErrorInstalled then places the
            ' units not yet imported. It receives x and y by value, so they keep the values
            ' reached before the throw.
            Try
                ' The layout routine is chosen by the source's outdoor-unit group key. The
                ' routines take xPoint and yPoint ByRef, and the x they leave behind feeds the
                ' block-count check after the Try.
                Select Case _ts_Drawing.GroupKey

                    Case OutdoorUnitGroupKeys.PAC_UX4_設備用,
                         OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル

                        If _ts_Drawing.SetOutdoorUnit IsNot Nothing Then
                            Select Case _ts_Drawing.SetOutdoorUnit.UnitSize
                                ' PAC sizes 850, 1120 and 1400 use the single branch-chain layout,
                                ' and 1600 uses the two-chain layout. Any other size, or a missing
                                ' SetOutdoorUnit, falls back to the generic tree layout.
                                Case 850, 1120, 1400
                                    Call DrawSchematicShape_850(xPoint, yPoint)
                                    Exit Select
                                Case 1600
                                    Call DrawSchematicShape_1600(xPoint, yPoint)
                                    Exit Select
                                Case Else
                                    ' Generic path: DrawOutdoorUnit places the outdoor side and
                                    ' returns the first drawing object still to lay out
                                    ' downstream. Resetting y to (CanvasBlockCount - 2) * 200
                                    ' matches where its trunk line ended. With CanvasBlockCount 3,
                                    ' y starts at 500 and the line runs to 500 - 300 = 200, which
                                    ' is (3 - 2) * 200.
                                    Dim tempItem As Object = DrawOutdoorUnit(xPoint, yPoint)
                                    xPoint = 100
                                    yPoint = (_ts_Schematic.CanvasBlockCount - 2) * 200
                                    Call DrawSchematicShape(tempItem, xPoint, yPoint)
                                    Exit Select
                            End Select
                        Else
                            Dim tempItem As Object = DrawOutdoorUnit(xPoint, yPoint)
                            xPoint = 100
                            yPoint = (_ts_Schematic.CanvasBlockCount - 2) * 200
                            Call DrawSchematicShape(tempItem, xPoint, yPoint)
                        End If
                        Exit Select

                    Case OutdoorUnitGroupKeys.GHP_T2大容量,
                         OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル,
                         OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量,
                         OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量_リニューアル
                        ' These group keys use DrawSchematicShape_LargeCapacity whatever the unit
                        ' size.
                        Call DrawSchematicShape_LargeCapacity(xPoint, yPoint)
                        Exit Select

                    Case OutdoorUnitGroupKeys.GHP_T1大容量,
                         OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル,
                         OutdoorUnitGroupKeys.GHP_U1大容量,
                         OutdoorUnitGroupKeys.GHP_U1大容量_リニューアル,
                         OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル
                        ' For these group keys the unit size decides: 1600 takes the paired
                        ' layout, and any other size takes the same layout as the group above.
                        If _ts_Drawing.SetOutdoorUnit.UnitSize = 1600 Then
                            Call DrawSchematicShape_LargeCapacity1600(xPoint, yPoint)
                        Else
                            Call DrawSchematicShape_LargeCapacity(xPoint, yPoint)
                        End If
                        Exit Select

                    Case Else


                        Dim tempItem As Object = DrawOutdoorUnit(xPoint, yPoint)
                        xPoint = 100
                        yPoint = (_ts_Schematic.CanvasBlockCount - 2) * 200
                        Call DrawSchematicShape(tempItem, xPoint, yPoint)
                End Select
            Catch ex As Exception
                'エラー発生後に系統図を生成してみる。
                Call AfterErrorInstalled(xPoint, yPoint)

            End Try

            beforeCount = _ts_Schematic.CanvasBlockCount
            ' Counts the 200-wide columns the layout used past the origin x of 100. The division
            ' yields a Double, which VB rounds to the nearest even Integer on assignment. Example:
            ' x = 1500 gives 7.
            afterCount = (xPoint - 100) / 200

            ' When the layout used more columns than the page has blocks, the block count grows
            ' and every shape shifts in y by 200 per added block. Example: 3 blocks and 7 columns
            ' shift everything by 800.
            If beforeCount < afterCount Then
                _ts_Schematic.CanvasBlockCount = afterCount
                _ts_Schematic.SdoPage.Shapes.MoveOffset(0, (afterCount - beforeCount) * 200)
                _root.MainWindow.SdoWrapper.RefreshDrawArea(_ts_Schematic.SdoPage)
                'ページの中心にスクロールする
                _ts_Schematic.SdoPage.SetZoom(1D, New Point(0, 0))
                _ts_Schematic.SdoPage.SetZoom(100D, New Point(0, 0))

                ' Redraws here only when the page was resized; the final Draw at the end of this
                ' method runs in either case.
                _ts_Schematic.SdoPage.Draw()
            End If

            '均油管の表示を設定する
            If _root.ActiveDocument.Properties.BalancePipeDisplayMode = TextDisplayModes.Hide Then
                ' Visibility of the ReverseOilPipe layer follows the document's
                ' BalancePipeDisplayMode. The layer is hidden only for TextDisplayModes.Hide and
                ' shown for any other value.
                _ts_Schematic.SdoPage.Layers(ReservedLayerKeys.ReverseOilPipe).Visible = False
            Else
                _ts_Schematic.SdoPage.Layers(ReservedLayerKeys.ReverseOilPipe).Visible = True
            End If


            '一度系統図の寸法を計算するために必要なため
            For Each outdoorUnitKey As Integer In _outdoorUnitList.Values

                ' Each outdoor unit recorded by ImportObject is taken out of the collection and
                ' added back in ascending key order of _outdoorUnitList. The re-adding therefore
                ' follows the drawing's unit index order rather than the order the layout placed
                ' the units.
                Dim ou As OutdoorUnit = _ts_Schematic.OutdoorUnits(outdoorUnitKey)
                Dim image As Belnedex.DrawingObjects.SdoImageShape = ou.Shape

                ' Remove must come before Add because the new unit reuses ou.Key. Import copies
                ' ou's data and Floor is cleared as at placement. The existing image shape is
                ' reattached, and its Tag is switched to the new unit so that shape-to-object
                ' lookups reach the object now in the collection.
                _ts_Schematic.OutdoorUnits.Remove(outdoorUnitKey)
                Dim schematicOu As OutdoorUnit = _ts_Schematic.OutdoorUnits.Add(ou.Key)
                schematicOu.Import(ou)
                schematicOu.Floor = Nothing
                schematicOu.Shape = image
                schematicOu.Shape.Refresh()
                schematicOu.Shape.Tag = schematicOu
            Next
            For Each indoorUnitKey As Integer In _indoorUnitList.Values

                ' Indoor units get the same rebuild, in ascending _indoorUnitList key order, which
                ' is derived from each drawing unit's Order.
                Dim iu As IndoorUnit = _ts_Schematic.IndoorUnits(indoorUnitKey)
                Dim image As Belnedex.DrawingObjects.SdoImageShape = iu.Shape
                _ts_Schematic.IndoorUnits.Remove(indoorUnitKey)
                Dim schematicIu As IndoorUnit = _ts_Schematic.IndoorUnits.Add(iu.Key)
                schematicIu.Import(iu)
                schematicIu.Floor = Nothing
                schematicIu.Shape = image
                schematicIu.Shape.Refresh()
                schematicIu.Shape.Tag = schematicIu

            Next

            '結線方式 Or 操作配線 Or 電源配線 Or　変換元が旧エスパシオシリーズ
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso
                (_ts_Schematic.PowerSupplyWiringType = PowerSupplyWiringTypeKeys.None And
                _ts_Schematic.ControlWires.Count = 0 And
                _ts_Schematic.PowerWires.Count = 0) AndAlso
                _ts_Schematic.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_E形エスパシオ Then
                ' Applies only in 国内 application mode. A power wiring type is picked when the
                ' schematic has none, has no control or power wires, and its outdoor-unit division
                ' group key is PAC_E形エスパシオ. The inner conditions use And, so all three are
                ' evaluated every time.
                _ts_Schematic.SelectPowerWiringTypeKey()

            End If

            '系統図ならば結線する
            'ユーザー入力モードを待避し、一度操作配線に切り替える
            workDrawMode = _root.MainWindow.SdoWrapper.InputMode
            ' AutoControlWiring runs with the wrapper in 操作配線 mode. The mode read just before is
            ' written back right after, so the user's current input mode is kept.
            _root.MainWindow.SdoWrapper.InputMode = InputModeTypes.操作配線

            _ts_Schematic.AutoControlWiring()

            _root.MainWindow.SdoWrapper.InputMode = workDrawMode

            ''''更新系 after
            _root.MainWindow.SdoWrapper.CollectPolygonShapes(_ts_Schematic.SdoPage.Shapes, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing)
            ' Post-edit sequence: refrigerant-tubing polygons are collected first, then every
            ' refresh flag is set before RefreshResult and AfterEditProcedure(True) run. The
            ' component tree is refreshed after those.
            _root.MainWindow.SdoWrapper.SetRefreshFlg_All(True)
            _ts_Schematic.RefreshResult()
            _root.MainWindow.SdoWrapper.AfterEditProcedure(True)
            'コンポーネントペインの反映
            _root.MainWindow.RefreshComponentTreeView()

            ' Runs after RefreshResult. A schematic tube left at SizeUpIndex 0 takes the index of
            ' its paired drawing copy when that index is above 0. Tubes that already have a
            ' nonzero index, and tubes with no pair, are left as they are.
            For Each tb As Tube In _ts_Schematic.Tubes
                'サイズアップスロットが0のとき
                If tb.SizeUpIndex = 0 Then
                    If _tubePairList.ContainsKey(tb) Then
                        Dim parentTube As Tube = _tubePairList(tb)
                        If parentTube.SizeUpIndex > 0 Then
                            tb.SizeUpIndex = parentTube.SizeUpIndex
                        End If
                    End If
                End If
            Next
            ' Runs after every tube has its final polyline, because it reads the polylines to
            ' orient each reducer image.
            Call refreshReducerAngle()

            _ts_Schematic.SdoPage.Draw()
        End Sub

        ''' <summary>
        ''' 系統図の寸法計算に必要な情報があるか確認する 
        ''' </summary>
        ''' <returns></returns>
        Private Function ErrorCheck() As Boolean
            ' Returns False on the first error of type 動力配線, 各機器電源配線 or 冷媒配管接続 in the source's
            ' error list; other error types do not block conversion. An empty tube collection also
            ' returns False, since every layout routine starts from tubes.
            For Each item As ErrorListItem In _ts_Drawing.ErrorLists
                Select Case item.ErrorTypeKey
                    Case ErrorListTypeKeys.動力配線,
                         ErrorListTypeKeys.各機器電源配線,
                         ErrorListTypeKeys.冷媒配管接続

                        Return False

                End Select
            Next

            If _ts_Drawing.Tubes.Count = 0 Then
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Creates the target system and its page. It must run before any layout routine, because
        ''' ImportObject, DrawLine and the block-count arithmetic all read _ts_Schematic and its
        ''' SdoPage. The new system takes the source's Text and 系統図 mode and imports the source with
        ''' the flags False, False, False, True. Its tab page is then added to the main window's
        ''' docking tab.
        ''' </summary>
        Private Sub CreateSystem()




            'タブページを追加し、新しい配管系統を追加する
            Dim workMode As DrawingModeKeys = DrawingModeKeys.系統図
            '系統作成
            _ts_Schematic = _root.ActiveDocument.TubingSystems.Add(_ts_Drawing.Text, workMode)
            '図面オブジェクトを使用 単線にする
            _ts_Schematic.Import(_ts_Drawing, False, False, False, True)
            ' Import runs first and DrawingMode is assigned afterwards, so 系統図 is the mode in
            ' effect whatever Import copied.
            _ts_Schematic.DrawingMode = workMode
            'タブページ
            Dim systemTabPage As C1.Win.C1Command.C1DockingTabPage = _ts_Schematic.TabPage
            _root.MainWindow.systemC1DockingTab.TabPages.Add(_ts_Schematic.TabPage)


            '描画画面
            _root.MainWindow.SelectSdoWrapper(_ts_Schematic.DrawingMode, False)
            'ページを作成し、描画モードに応じたレイヤを挿入する
            Dim page As Belnedex.DrawingObjects.SdoPage = _root.MainWindow.SdoWrapper.AddSdoPage(_ts_Schematic, _ts_Schematic.TabPage, False)
            ' The wrapper for 系統図 mode is selected before AddSdoPage, so the page is built with
            ' that mode's layers. The page is refreshed and then assigned to the system, after
            ' which the tab is selected and the zoom set.
            _root.MainWindow.SdoWrapper.RefreshDrawArea(page)
            'SDOページをシステムにセット
            _ts_Schematic.SdoPage = page
            'タブページを選択
            _root.MainWindow.systemC1DockingTab.SelectedTab = systemTabPage
            'ページの中心にスクロールする
            _ts_Schematic.SdoPage.SetZoom(100D, New Point(0, 0))

            'エラーチェック
            _ts_Schematic.ErrorCheck(ErrorCheckRangeKeys.All)

            'エラーリスト
            _root.MainWindow.ReloadErrorList()

            'プロパティをリセットにする
            _root.MainWindow.SdoWrapper.InputMode = _root.MainWindow.SdoWrapper.InputMode

            'コンポーネントペインの反映
            _root.MainWindow.RefreshComponentTreeView()

        End Sub

        ''' <summary>
        ''' Lays out the outdoor side for the generic path and returns the object DrawSchematicShape
        ''' should continue from. That is the first object past the outdoor trunk tube, or Nothing
        ''' when that object is an indoor unit this method already placed. With one outdoor unit the
        ''' trunk is that unit's first out tube. With several, the trunk is the system's InMainTube,
        ''' and DrawOutdoorUnits places the units upstream.
        ''' </summary>
        Private Function DrawOutdoorUnit(ByRef drawXpoint As Double, ByRef drawYpoint As Double) As Object

            Dim resultObj As Object = Nothing


            ' Single unit: the outdoor unit sits at the origin, and its trunk line starts at the
            ' unit's own y.
            If _ts_Drawing.OutdoorUnits.Count = 1 Then
                '室外機
                Dim ou As OutdoorUnit = _ts_Drawing.OutdoorUnits.ItemAt(0)
                ImportObject(ou, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint))
                ' tempTb is a scratch copy of the trunk tube. ObjectNextItem adds riser or up/down
                ' lengths and valve data into it, and DrawLine imports it into the schematic tube,
                ' so the drawn tube carries the combined length.
                Dim tu As Tube = CType(ou.OutItems(0), Tube)
                Dim tempTb As Tube
                tempTb = _root.ObjectCreator.CreateTube(tu.OwnerCollection)
                tempTb.Import(tu, False)

                If GetObjectType(tu.OutItems(0)) = ObjectTypeKeys.ライザー OrElse GetObjectType(tu.OutItems(0)) = ObjectTypeKeys.立上り立下がり Then
                    resultObj = ObjectNextItem(tu.OutItems(0), tempTb, True)
                Else
                    resultObj = tu.OutItems(0)
                End If


                ' An indoor unit directly on the trunk gets a 400-long drop and is placed at its
                ' end. resultObj is then cleared, leaving the caller nothing more to lay out.
                ' Otherwise the drop is 300 long, ending where the caller restarts at
                ' (CanvasBlockCount - 2) * 200.
                If GetObjectType(resultObj) = ObjectTypeKeys.室内機 Then

                    Dim workList As New List(Of Double())
                    workList.Add(New Double() {drawXpoint, drawYpoint})
                    workList.Add(New Double() {drawXpoint, drawYpoint - 400})

                    Call DrawLine(workList, tempTb, tu.IsMainTube)

                    ImportObject(resultObj, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint - 400))
                    resultObj = Nothing
                Else
                    Dim workList As New List(Of Double())
                    workList.Add(New Double() {drawXpoint, drawYpoint})
                    workList.Add(New Double() {drawXpoint, drawYpoint - 200 - 100})

                    Call DrawLine(workList, tempTb, tu.IsMainTube)
                End If
            Else
                'スタート配管
                Dim mainTb As Tube = _ts_Drawing.InMainTube
                ' Several units: layout starts from the system's InMainTube, and the trunk begins
                ' at y - 100. That band between y and y - 100 is where DrawOutdoorUnits draws its
                ' stubs from y and its horizontal runs along y - 100.
                Dim tempTb As Tube
                tempTb = _root.ObjectCreator.CreateTube(mainTb.OwnerCollection)
                tempTb.Import(mainTb, False)

                If GetObjectType(mainTb.OutItems(0)) = ObjectTypeKeys.ライザー OrElse GetObjectType(mainTb.OutItems(0)) = ObjectTypeKeys.立上り立下がり Then
                    resultObj = ObjectNextItem(mainTb.OutItems(0), tempTb, True)
                Else
                    resultObj = mainTb.OutItems(0)
                End If

                If GetObjectType(resultObj) = ObjectTypeKeys.室内機 Then
                    Dim workList As New List(Of Double())
                    workList.Add(New Double() {drawXpoint, drawYpoint - 100})
                    workList.Add(New Double() {drawXpoint, drawYpoint - 400})

                    Call DrawLine(workList, tempTb, mainTb.IsMainTube)

                    ImportObject(resultObj, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint - 400))
                    resultObj = Nothing
                Else
                    Dim workList As New List(Of Double())
                    workList.Add(New Double() {drawXpoint, drawYpoint - 100})
                    workList.Add(New Double() {drawXpoint, drawYpoint - 200 - 100})

                    Call DrawLine(workList, tempTb, mainTb.IsMainTube)
                End If

                ' Walks upstream from the main tube's inlet, placing outdoor units in columns from
                ' the current x. xPoint may advance here, but the caller resets it to 100 before
                ' the downstream layout.
                Call DrawOutdoorUnits(mainTb.InItems(0), drawXpoint, drawYpoint)

                _ts_Schematic.SetOutdoorUnit = _ts_Drawing.SetOutdoorUnit
            End If

            Return resultObj

        End Function

        ''' <summary>
        ''' 複数台の室外機
        ''' </summary>
        ''' <param name="startObject"></param>
        ''' <param name="drawXpoint"></param>
        ''' <param name="drawYpoint"></param>
        Private Sub DrawOutdoorUnits(ByVal startObject As Object, ByRef drawXpoint As Double, ByRef drawYpoint As Double)

            ' Recursive upstream walk that places the outdoor units feeding startObject. A branch
            ' splits the walk into its two inlets. A tube draws a stub or a horizontal run and
            ' recurses into its inlet. An outdoor unit is placed at the current (x, y). Horizontal
            ' runs advance x by 200, so a further unit lands in the next column.
            Select Case GetObjectType(startObject)
                Case ObjectTypeKeys.分岐菅
                    ' Both inlets are probed upstream with ObjectNextItem into one scratch tube,
                    ' whose accumulated length is discarded. Each flag is 0 when the object
                    ' reached is an outdoor unit and 1 otherwise.
                    Dim br As Branch = CType(startObject, Branch)

                    '室外機への道しるべの配管
                    Dim tempBrA As Tube = _root.ObjectCreator.CreateTube(CType(br.InItems(0), Tube).OwnerCollection)
                    '起動順が一番古い配管に室外機が繋がっているかどうか
                    Dim outdoorUnitConnectA As Integer = If(GetObjectType(ObjectNextItem(CType(br.InItems(0), Tube).InItems(0), tempBrA, False)) = ObjectTypeKeys.室外機, 0, 1)
                    '最後に起動した配管に室外機が繋がっているかどうか
                    Dim outdoorUnitConnectB As Integer = If(GetObjectType(ObjectNextItem(CType(br.InItems(1), Tube).InItems(0), tempBrA, False)) = ObjectTypeKeys.室外機, 0, 1)

                    ' Both inlets end directly at outdoor units. The inlet whose tube is shorter
                    ' (InItems(1) on a tie) is walked at the current x. The other unit is placed
                    ' at x + 200 and joined by an L-shaped line through (x, y - 100) and (x + 200,
                    ' y - 100). From here on the flags serve as indexes into br.InItems.
                    If outdoorUnitConnectA = 0 AndAlso outdoorUnitConnectB = 0 Then
                        '起動順だけではどちらに室外機が繋がっているか判別できないため
                        '配管長が長い方のパスで座標を取得する
                        Dim tbA As Tube = CType(br.InItems(0), Tube)
                        Dim tbB As Tube = CType(br.InItems(1), Tube)

                        If tbA.Length < tbB.Length Then
                            outdoorUnitConnectA = 0
                            outdoorUnitConnectB = 1
                        Else
                            outdoorUnitConnectA = 1
                            outdoorUnitConnectB = 0
                        End If
                        Call DrawOutdoorUnits(br.InItems(outdoorUnitConnectA), drawXpoint, drawYpoint)

                        Dim tempTb As Tube = _root.ObjectCreator.CreateTube(CType(br.InItems(outdoorUnitConnectA), Tube).OwnerCollection)
                        ' tempTb is created in the first inlet's owner collection but imports the
                        ' second inlet tube. ObjectNextItem then walks upstream from that tube's
                        ' inlet, and the object it returns is the one placed at x + 200.
                        tempTb.Import(br.InItems(outdoorUnitConnectB), False)
                        Dim resultObj As Object = ObjectNextItem(CType(br.InItems(outdoorUnitConnectB), Tube).InItems(0), tempTb, False)

                        Dim workList As New List(Of Double())
                        workList.Add(New Double() {drawXpoint, drawYpoint - 100})
                        workList.Add(New Double() {drawXpoint + 200, drawYpoint - 100})
                        workList.Add(New Double() {drawXpoint + 200, drawYpoint})

                        Call DrawLine(workList, tempTb, CType(br.InItems(outdoorUnitConnectB), Tube).IsMainTube)

                        ImportObject(resultObj, New Belnedex.DrawingObjects.SdoPoint(drawXpoint + 200, drawYpoint))

                        Exit Sub
                    ElseIf outdoorUnitConnectA = 1 AndAlso outdoorUnitConnectB = 1 Then
                        'ありえないはず
                        Throw New Exception
                    End If
                    ' One inlet reaches an outdoor unit and the other does not. Because the flag
                    ' values double as indexes, the direct inlet is walked first at the current x
                    ' and the other inlet after it. Example: flags A = 1 and B = 0 walk
                    ' InItems(1), then InItems(0). When neither inlet reaches a unit, the
                    ' exception above ends the layout.
                    Call DrawOutdoorUnits(br.InItems(outdoorUnitConnectA), drawXpoint, drawYpoint)
                    Call DrawOutdoorUnits(br.InItems(outdoorUnitConnectB), drawXpoint, drawYpoint)
                    Exit Select
                ' An outdoor unit is placed at the current point without changing x; columns
                ' advance only in the tube cases.
                Case ObjectTypeKeys.室外機
                    ImportObject(startObject, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint))
                    Exit Select
                Case ObjectTypeKeys.配管
                    Dim t As Tube = CType(startObject, Tube)
                    Dim tempTb2 As Tube
                    tempTb2 = _root.ObjectCreator.CreateTube(t.OwnerCollection)
                    tempTb2.Import(t, False)
                    ' An inlet that is an outdoor unit, directly or past risers and up/down
                    ' pieces, gets a vertical stub from y to y - 100 with no change to x. Any
                    ' other inlet gets a horizontal run along y - 100 to the next column, and x
                    ' moves on by 200 before the walk continues.
                    If GetObjectType(t.InItems(0)) = ObjectTypeKeys.室外機 Then
                        Dim workList As New List(Of Double())
                        workList.Add(New Double() {drawXpoint, drawYpoint})
                        workList.Add(New Double() {drawXpoint, drawYpoint - 100})

                        Call DrawLine(workList, tempTb2, t.IsMainTube)

                        Call DrawOutdoorUnits(t.InItems(0), drawXpoint, drawYpoint)
                        Exit Select
                    ElseIf GetObjectType(t.InItems(0)) = ObjectTypeKeys.立上り立下がり OrElse GetObjectType(t.InItems(0)) = ObjectTypeKeys.ライザー Then
                        'ライザー,立上り立下がり
                        Dim resultObj As Object = ObjectNextItem(t.InItems(0), tempTb2, False)

                        If GetObjectType(resultObj) = ObjectTypeKeys.室外機 Then


                            Dim workList As New List(Of Double())
                            workList.Add(New Double() {drawXpoint, drawYpoint})
                            workList.Add(New Double() {drawXpoint, drawYpoint - 100})

                            Call DrawLine(workList, tempTb2, t.IsMainTube)
                        Else
                            Dim workList As New List(Of Double())
                            workList.Add(New Double() {drawXpoint, drawYpoint - 100})
                            drawXpoint += 200
                            workList.Add(New Double() {drawXpoint, drawYpoint - 100})

                            Call DrawLine(workList, tempTb2, t.IsMainTube)
                        End If
                        Call DrawOutdoorUnits(resultObj, drawXpoint, drawYpoint)
                        Exit Select
                    Else
                        Dim workList As New List(Of Double())
                        workList.Add(New Double() {drawXpoint, drawYpoint - 100})
                        drawXpoint += 200
                        workList.Add(New Double() {drawXpoint, drawYpoint - 100})

                        Call DrawLine(workList, tempTb2, t.IsMainTube)

                        Call DrawOutdoorUnits(t.InItems(0), drawXpoint, drawYpoint)
                        Exit Select
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' 系統図用頂点リスト作成
        ''' </summary>
        ''' <param name="startObject"></param>
        ''' <param name="drawXpoint"></param>
        ''' <param name="drawYpoint"></param>
        Private Sub DrawSchematicShape(ByVal startObject As Object, ByRef drawXpoint As Double, ByRef drawYpoint As Double)

            ' Recursive downstream layout starting from startObject. A tube draws a vertical
            ' segment, 100 long into an indoor unit and 200 long into anything else, then
            ' recurses. An indoor unit is placed at y - 100 and moves x on by one column.
            ' Recursive calls pass drawYpoint - 200 as an expression, so VB hands the callee a
            ' temporary and y changes stay local. x is the caller's own variable, so it carries
            ' forward the columns the subtree used.
            Select Case GetObjectType(startObject)
                Case ObjectTypeKeys.配管
                    '一般箇所はこの配管頂点セットから始まる

                    Dim t As Tube = CType(startObject, Tube)
                    Select Case GetObjectType(t.OutItems(0))
                        ' Example: at (300, 200) the tube runs to (300, 100), the indoor unit is
                        ' placed at (300, 100), and x becomes 500 for the next sibling.
                        Case ObjectTypeKeys.室内機
                            Dim workList As New List(Of Double())
                            workList.Add(New Double() {drawXpoint, drawYpoint})
                            workList.Add(New Double() {drawXpoint, drawYpoint - 100})


                            Dim tempTb As Tube = _root.ObjectCreator.CreateTube(t.OwnerCollection)

                            tempTb.Import(t, False)

                            Call DrawLine(workList, tempTb, t.IsMainTube)

                            ImportObject(t.OutItems(0), New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint - 100))
                            drawXpoint += 200
                            Exit Select

                        ' Branch, reducer and solenoid valve outlets follow one pattern: a
                        ' 200-long vertical line from the current point, then the object is laid
                        ' out at its end.
                        Case ObjectTypeKeys.分岐菅
                            Dim workList As New List(Of Double())
                            workList.Add(New Double() {drawXpoint, drawYpoint}) '分岐からスタート
                            workList.Add(New Double() {drawXpoint, drawYpoint - 200})

                            Dim tempTb As Tube = _root.ObjectCreator.CreateTube(t.OwnerCollection)
                            tempTb.Import(t, False)

                            Call DrawLine(workList, tempTb, t.IsMainTube)

                            DrawSchematicShape(t.OutItems(0), drawXpoint, drawYpoint - 200)
                            Exit Select
                        Case ObjectTypeKeys.レデューサー
                            Dim workList As New List(Of Double())

                            workList.Add(New Double() {drawXpoint, drawYpoint})

                            workList.Add(New Double() {drawXpoint, drawYpoint - 200})

                            Dim tempTb As Tube = _root.ObjectCreator.CreateTube(t.OwnerCollection)
                            tempTb.Import(t, False)

                            Call DrawLine(workList, tempTb, t.IsMainTube)

                            DrawSchematicShape(t.OutItems(0), drawXpoint, drawYpoint - 200)

                            Exit Select
                        Case ObjectTypeKeys.電磁弁
                            Dim workList As New List(Of Double())

                            workList.Add(New Double() {drawXpoint, drawYpoint})

                            workList.Add(New Double() {drawXpoint, drawYpoint - 200})

                            Dim tempTb As Tube = _root.ObjectCreator.CreateTube(t.OwnerCollection)
                            tempTb.Import(t, False)

                            Call DrawLine(workList, tempTb, t.IsMainTube)

                            DrawSchematicShape(t.OutItems(0), drawXpoint, drawYpoint - 200)

                            Exit Select
                        ' The riser is skipped downstream into the scratch copy, and the object
                        ' beyond it sets the drop length. The drop is 100 toward an indoor unit,
                        ' whose own case places it at the y - 100 the drop ended on. Toward a
                        ' branch or anything else the drop is 200.
                        Case ObjectTypeKeys.ライザー


                            Dim tempTb As Tube = _root.ObjectCreator.CreateTube(t.OwnerCollection)
                            tempTb.Import(t, False)

                            Dim resultObj As Object = ObjectNextItem(t.OutItems(0), tempTb, True)

                            If GetObjectType(resultObj) = ObjectTypeKeys.分岐菅 Then

                                Dim workList As New List(Of Double())
                                workList.Add(New Double() {drawXpoint, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint - 200})

                                Call DrawLine(workList, tempTb, t.IsMainTube)

                                DrawSchematicShape(resultObj, drawXpoint, drawYpoint - 200)
                            ElseIf GetObjectType(resultObj) = ObjectTypeKeys.室内機 Then

                                Dim workList As New List(Of Double())
                                workList.Add(New Double() {drawXpoint, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint - 100})

                                Call DrawLine(workList, tempTb, t.IsMainTube)

                                DrawSchematicShape(resultObj, drawXpoint, drawYpoint)

                            Else
                                Dim workList As New List(Of Double())

                                workList.Add(New Double() {drawXpoint, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint - 200})

                                Call DrawLine(workList, tempTb, t.IsMainTube)

                                DrawSchematicShape(resultObj, drawXpoint, drawYpoint - 200)

                            End If
                            Exit Select
                        ' 立上り立下がり objects (UpDown) are handled the same way as risers just above.
                        Case ObjectTypeKeys.立上り立下がり


                            Dim tempTb As Tube = _root.ObjectCreator.CreateTube(t.OwnerCollection)
                            tempTb.Import(t, False)
                            Dim resultObj As Object = ObjectNextItem(t.OutItems(0), tempTb, True)

                            If GetObjectType(resultObj) = ObjectTypeKeys.分岐菅 Then

                                Dim workList As New List(Of Double())
                                workList.Add(New Double() {drawXpoint, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint - 200})

                                Call DrawLine(workList, tempTb, t.IsMainTube)

                                DrawSchematicShape(resultObj, drawXpoint, drawYpoint - 200)
                            ElseIf GetObjectType(resultObj) = ObjectTypeKeys.室内機 Then

                                Dim workList As New List(Of Double())
                                workList.Add(New Double() {drawXpoint, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint - 100})

                                Call DrawLine(workList, tempTb, t.IsMainTube)

                                DrawSchematicShape(resultObj, drawXpoint, drawYpoint)
                            Else


                                Dim workList As New List(Of Double())
                                workList.Add(New Double() {drawXpoint, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint - 200})

                                Call DrawLine(workList, tempTb, t.IsMainTube)

                                DrawSchematicShape(resultObj, drawXpoint, drawYpoint - 200)
                            End If
                            Exit Select
                        Case Else
                            ' Any other outlet type ends the layout with an exception, which
                            ' ConvertSchematicSystem catches.
                            Throw New Exception
                    End Select
                    Exit Select
                ' Placement of an indoor unit claims its column, so the next sibling starts 200
                ' further along x.
                Case ObjectTypeKeys.室内機
                    ImportObject(startObject, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint - 100))
                    drawXpoint += 200
                    Exit Select
                ' Reducers and valves take no column of their own. They are placed at the current
                ' point, and their outlet tube starts from that same point.
                Case ObjectTypeKeys.レデューサー
                    '最後に繋ぐ機器
                    Dim re As Reducer = CType(startObject, Reducer)
                    ImportObject(startObject, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint))

                    DrawSchematicShape(re.OutItems(0), drawXpoint, drawYpoint)

                    Exit Select
                Case ObjectTypeKeys.電磁弁
                    Dim sv As SolenoidValve = CType(startObject, SolenoidValve)
                    ImportObject(startObject, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint))

                    DrawSchematicShape(sv.OutItems(0), drawXpoint, drawYpoint)

                    Exit Select
                ' Branch: one outlet is laid out first from the current x. The other outlet then
                ' joins it with a horizontal run from tempX, the branch's own column, to the
                ' column x has reached.
                Case ObjectTypeKeys.分岐菅


                    Dim tempX As Double = drawXpoint
                    Dim key As Integer = 0
                    Dim placeKey As Integer = 0
                    Dim br As Branch = CType(startObject, Branch)
                    ' The indoor-unit counts below each outlet, read through the schematic
                    ' system's Connection, decide which outlet is drawn first.
                    Dim indoorUnitA As List(Of IndoorUnit) = _ts_Schematic.Connection.GetBottomConnectedIndoorUnits(br.OutItems(0))
                    Dim indoorUnitB As List(Of IndoorUnit) = _ts_Schematic.Connection.GetBottomConnectedIndoorUnits(br.OutItems(1))

                    ' Equal counts: each floor in the source's FloorList gets its position in
                    ' enumeration order. The outlet whose first indoor unit is on a floor nearer
                    ' the first outdoor unit's floor goes first, with outlet 0 winning a tie.
                    ' Example: positions outdoor 0, A 2, B 1 give |0 - 2| = 2 > |0 - 1| = 1, so
                    ' outlet 1 goes first. A floor that is not found keeps position -1.
                    If indoorUnitA.Count = indoorUnitB.Count Then
                        '繋がっている室内機の数が等しい場合は構成機器がある階数を比べる
                        Dim drawKeyO As Integer = -1
                        Dim drawKeyA As Integer = -1
                        Dim drawKeyB As Integer = -1


                        Dim placeCount As Integer = 0
                        For Each fl As Floor In _ts_Drawing.FloorList.Values
                            If fl.Key = _ts_Drawing.OutdoorUnits.ItemAt(0).Floor.Key Then
                                drawKeyO = placeCount
                            End If
                            If fl.Key = indoorUnitA(0).Floor.Key Then
                                drawKeyA = placeCount
                            End If
                            If fl.Key = indoorUnitB(0).Floor.Key Then
                                drawKeyB = placeCount
                            End If

                            ' The scan stops as soon as all three floor positions have been found.
                            If drawKeyO > -1 AndAlso drawKeyA > -1 AndAlso drawKeyB > -1 Then
                                Exit For
                            End If
                            placeCount += +1
                        Next


                        '階数の差が小さい方を先に描く
                        If Math.Abs(drawKeyO - drawKeyA) <= Math.Abs(drawKeyO - drawKeyB) Then
                            key = 0
                            placeKey = 1
                        Else
                            key = 1
                            placeKey = 0
                        End If
                    ElseIf indoorUnitA.Count < indoorUnitB.Count Then
                        '均等しい方を後にする
                        key = 0
                        placeKey = 1
                    Else
                        key = 1
                        placeKey = 0
                    End If


                    ' When the counts differ, the outlet with fewer indoor units goes first. That
                    ' outlet is laid out in its own columns and advances x, while tempX still
                    ' holds the branch's column for the second outlet's connecting run.
                    DrawSchematicShape(br.OutItems(key), drawXpoint, drawYpoint)

                    '配列管
                    Dim tempTb As Tube = CType(br.OutItems(placeKey), Tube)

                    ' The second outlet leads to exactly one indoor unit. It gets an L-shaped line
                    ' from the branch column along y to the current x, then a drop: 100 to an
                    ' indoor unit, or 200 to a reducer, valve or the object past a riser. Example:
                    ' a branch at x = 100 whose first outlet used columns 100 and 300 leaves x =
                    ' 500, so the run goes from (100, y) to (500, y).
                    If _ts_Schematic.Connection.GetBottomConnectedIndoorUnits(br.OutItems(placeKey)).Count = 1 Then
                        Select Case GetObjectType(tempTb.OutItems(0))
                            Case ObjectTypeKeys.室内機
                                Dim workList As New List(Of Double())
                                workList.Add(New Double() {tempX, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint - 100})

                                Dim tempTb1 As Tube = _root.ObjectCreator.CreateTube(tempTb.OwnerCollection)
                                tempTb1.Import(tempTb, False)

                                Call DrawLine(workList, tempTb1, tempTb.IsMainTube)
                                ImportObject(tempTb.OutItems(0), New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint - 100))
                                drawXpoint += 200

                            Case ObjectTypeKeys.レデューサー
                                Dim workList As New List(Of Double())
                                workList.Add(New Double() {tempX, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint - 200})

                                '配列管
                                Dim tempTb1 As Tube = _root.ObjectCreator.CreateTube(tempTb.OwnerCollection)
                                tempTb1.Import(tempTb, False)

                                Call DrawLine(workList, tempTb1, tempTb.IsMainTube)

                                DrawSchematicShape(tempTb.OutItems(0), drawXpoint, drawYpoint - 200)
                            Case ObjectTypeKeys.電磁弁
                                Dim workList As New List(Of Double())
                                workList.Add(New Double() {tempX, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint})
                                workList.Add(New Double() {drawXpoint, drawYpoint - 200})

                                '配列管
                                Dim tempTb1 As Tube = _root.ObjectCreator.CreateTube(tempTb.OwnerCollection)
                                tempTb1.Import(tempTb, False)

                                Call DrawLine(workList, tempTb1, tempTb.IsMainTube)

                                DrawSchematicShape(tempTb.OutItems(0), drawXpoint, drawYpoint - 200)
                            Case ObjectTypeKeys.ライザー
                                Dim tempTb1 As Tube = _root.ObjectCreator.CreateTube(tempTb.OwnerCollection)
                                tempTb1.Import(tempTb, False)
                                Dim tempObj As Object = ObjectNextItem(tempTb.OutItems(0), tempTb1, True)

                                If GetObjectType(tempObj) = ObjectTypeKeys.室内機 Then

                                    Dim workList As New List(Of Double())
                                    workList.Add(New Double() {tempX, drawYpoint})
                                    workList.Add(New Double() {drawXpoint, drawYpoint})
                                    workList.Add(New Double() {drawXpoint, drawYpoint - 100})
                                    Call DrawLine(workList, tempTb1, tempTb.IsMainTube)

                                    ImportObject(tempObj, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint - 100))
                                    drawXpoint += 200
                                Else
                                    Dim workList As New List(Of Double())
                                    workList.Add(New Double() {tempX, drawYpoint})
                                    workList.Add(New Double() {drawXpoint, drawYpoint})
                                    workList.Add(New Double() {drawXpoint, drawYpoint - 200})
                                    Call DrawLine(workList, tempTb1, tempTb.IsMainTube)

                                    DrawSchematicShape(tempObj, drawXpoint, drawYpoint - 200)
                                End If
                            Case ObjectTypeKeys.立上り立下がり
                                Dim tempTb1 As Tube = _root.ObjectCreator.CreateTube(tempTb.OwnerCollection)
                                tempTb1.Import(tempTb, False)
                                Dim tempObj As Object = ObjectNextItem(tempTb.OutItems(0), tempTb1, True)

                                If GetObjectType(tempObj) = ObjectTypeKeys.室内機 Then

                                    Dim workList As New List(Of Double())
                                    workList.Add(New Double() {tempX, drawYpoint})
                                    workList.Add(New Double() {drawXpoint, drawYpoint})
                                    workList.Add(New Double() {drawXpoint, drawYpoint - 100})
                                    Call DrawLine(workList, tempTb1, tempTb.IsMainTube)

                                    ImportObject(tempObj, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint - 100))
                                    drawXpoint += 200
                                Else

                                    Dim workList As New List(Of Double())
                                    workList.Add(New Double() {tempX, drawYpoint})
                                    workList.Add(New Double() {drawXpoint, drawYpoint})
                                    workList.Add(New Double() {drawXpoint, drawYpoint - 200})
                                    Call DrawLine(workList, tempTb1, tempTb.IsMainTube)

                                    DrawSchematicShape(tempObj, drawXpoint, drawYpoint - 200)
                                End If
                                Exit Select
                            Case Else
                                Throw New Exception
                        End Select
                        Exit Select
                    Else
                        '室内機の数なしなら配列
                        Dim rowDraw As Object = DrawHorizonPipe(tempTb, tempX, drawXpoint, drawYpoint)

                        ' Several indoor units on the second outlet: DrawHorizonPipe runs along y
                        ' from tempX, placing fittings in new columns, until it reaches a branch.
                        ' That branch is then laid out from the current point.
                        DrawSchematicShape(rowDraw, drawXpoint, drawYpoint)

                        Exit Select
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Layout for PAC sizes 850, 1120 and 1400, where the indoor unit's inlets and the outdoor
        ''' units hang off a chain of branches. The indoor unit is placed first with its own
        ''' function points, and its two inlet tubes are joined to them. The main out tube is drawn
        ''' next. Then the chain from InMainTube's inlet is walked one branch per column toward
        ''' lower x, each branch placing its outdoor units.
        ''' </summary>
        Private Sub DrawSchematicShape_850(ByRef drawXpoint As Double, ByRef drawYpoint As Double)

            Dim startTb As Tube = Nothing
            Dim tempTb As Tube = Nothing
            Dim point As Object = Nothing
            Dim verList As List(Of Double()) = Nothing
            Dim indoorUnitList As Dictionary(Of Integer, Double()) = New Dictionary(Of Integer, Double())

            '室外機幅増す
            drawXpoint += 200 * (_ts_Drawing.OutdoorUnits.Count - 1)
            ' x moves 200 per extra outdoor unit, and y moves 400 to the indoor unit's row.
            ' Example: 3 outdoor units starting from (100, 500) put the indoor unit at (500, 100).
            drawYpoint -= 400
            Dim indoorUnit As IndoorUnit = _ts_Drawing.IndoorUnits.ItemAt(0)

            ' With the flag set, the indoor shape's function points are replaced by two connect
            ' points 10 either side of its pin. FunctionPoints(0) and (1) are read in the loop
            ' below.
            Call ImportObject(indoorUnit, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint), True)


            Dim tempiu As IndoorUnit = _ts_Schematic.IndoorUnits.ItemAt(0)

            'エスパシオ基本台数６台　R408では１０台
            'ただし使われるのは基本台数なので、基本台数分のPIN（Shape）を生成すればよい
            '基本台数未満の場合はSTART_APPVOの位置を基準とし
            'そこから基本台数分のPINをしたがったところに配管を引っ張せば良い
            '中央にあるべき
            For index As Integer = 0 To 1
                ' Each of the indoor unit's first two inlet tubes is copied, and its upstream
                ' risers are merged into the copy; the object that call returns is not used. The
                ' tube is drawn from (x, y + 100) across to the function point's x, then to the
                ' point itself.
                startTb = CType(indoorUnit.InItems(index), Tube)
                tempTb = _root.ObjectCreator.CreateTube(startTb.OwnerCollection)
                tempTb.Import(startTb, False)
                If _
                    GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.ライザー OrElse
                    GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.立上り立下がり Then

                    Call ObjectNextItem(startTb.InItems(0), tempTb, False)
                End If

                verList = New List(Of Double())
                verList.Add(New Double() {drawXpoint, drawYpoint + 100})
                verList.Add(New Double() {tempiu.Shape.FunctionPoints.Item(index).Location.X, (drawYpoint + 100)})
                verList.Add(New Double() {tempiu.Shape.FunctionPoints.Item(index).Location.X, tempiu.Shape.FunctionPoints.Item(index).Location.Y})

                Call DrawLine(verList, tempTb, startTb.IsMainTube)

            Next

            ' y now sits 100 past the indoor row, and the main out tube runs 200 further. In the
            ' example that is (500, 200) to (500, 400), which leaves y at 400.
            drawYpoint += 100


            'mainTubeの高さを変更
            startTb = _ts_Drawing.OutMainTube
            tempTb = _root.ObjectCreator.CreateTube(startTb.OwnerCollection)
            tempTb.Import(startTb, False)
            If _
                GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.ライザー OrElse
                GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.立上り立下がり Then

                Call ObjectNextItem(startTb.InItems(0), tempTb, False)
            End If
            verList = New List(Of Double())
            verList.Add(New Double() {drawXpoint, drawYpoint})
            verList.Add(New Double() {drawXpoint, drawYpoint + 200})

            Call DrawLine(verList, tempTb, startTb.IsMainTube)
            drawYpoint += 200

            ' Branch chain walk: each branch's inlets are examined in order. An outdoor-unit inlet
            ' gets a 100-long stub, and the unit is placed at y + 100: the first such inlet at the
            ' current x, a later one at x - 200 through an L. A branch inlet gets a run to x - 200
            ' and becomes the next branch. In the example the first unit lands at (500, 500), back
            ' on the starting row.
            point = _ts_Drawing.InMainTube.InItems(0)
            Dim br As Branch
            Do
                br = CType(point, Branch)
                point = Nothing
                Dim outOv As Boolean = False
                For Each startTb In br.InItems
                    tempTb = _root.ObjectCreator.CreateTube(startTb.OwnerCollection)
                    tempTb.Import(startTb, False)
                    ' The riser walk here only merges lengths and valve data into the copy. The
                    ' Select below tests the tube's immediate inlet.
                    If GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.ライザー OrElse
                        GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.立上り立下がり Then

                        Call ObjectNextItem(startTb.InItems(0), tempTb, False)
                    End If

                    Select Case GetObjectType(startTb.InItems(0))
                        Case ObjectTypeKeys.室外機
                            If outOv Then
                                verList = New List(Of Double())
                                verList.Add(New Double() {drawXpoint, drawYpoint})
                                verList.Add(New Double() {drawXpoint - 200, drawYpoint})
                                verList.Add(New Double() {drawXpoint - 200, drawYpoint + 100})

                                Call DrawLine(verList, tempTb, startTb.IsMainTube)

                                Dim ou As OutdoorUnit = CType(startTb.InItems(0), OutdoorUnit)
                                Call ImportObject(ou, New Belnedex.DrawingObjects.SdoPoint(drawXpoint - 200, drawYpoint + 100), True)
                            Else
                                verList = New List(Of Double())
                                verList.Add(New Double() {drawXpoint, drawYpoint})
                                verList.Add(New Double() {drawXpoint, (drawYpoint) + (100)})

                                Call DrawLine(verList, tempTb, startTb.IsMainTube)

                                Dim ou As OutdoorUnit = CType(startTb.InItems(0), OutdoorUnit)
                                Call ImportObject(ou, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint + 100), True)

                            End If

                            outOv = True
                        Case ObjectTypeKeys.分岐菅
                            verList = New List(Of Double())
                            verList.Add(New Double() {drawXpoint, drawYpoint})
                            verList.Add(New Double() {drawXpoint - 200, drawYpoint})

                            Call DrawLine(verList, tempTb, startTb.IsMainTube)

                            '配列情報記録
                            point = startTb.InItems(0)

                    End Select
                Next
                ' Each step of the chain moves one column toward lower x.
                drawXpoint -= 200
            Loop Until point Is Nothing

            _ts_Schematic.SetOutdoorUnit = _ts_Drawing.SetOutdoorUnit
        End Sub

        ''' <summary>
        ''' Layout for PAC size 1600, where each of the indoor unit's two inlets leads, past any
        ''' risers or up/down pieces, to its own branch chain. Each inlet tube is drawn from its
        ''' function point out to x - 200 on its own row. That point and the object reached are
        ''' stored. Each stored chain is then walked as in DrawSchematicShape_850, starting from its
        ''' point.
        ''' </summary>
        Private Sub DrawSchematicShape_1600(ByRef drawXpoint As Double, ByRef drawYpoint As Double)

            Dim startTb As Tube = Nothing
            Dim tempTb As Tube = Nothing
            Dim point As Object = Nothing
            Dim verList As List(Of Double()) = Nothing
            Dim indoorUnitList As Dictionary(Of Integer, Double()) = New Dictionary(Of Integer, Double())

            '室外機幅増す
            drawXpoint += 200 * (_ts_Drawing.OutdoorUnits.Count / 2)
            ' x moves 200 per pair of outdoor units. Example: 4 units starting from x 100 put the
            ' indoor unit at x 500.
            drawYpoint -= 400
            Dim indoorUnit As IndoorUnit = _ts_Drawing.IndoorUnits.ItemAt(0)

            Call ImportObject(indoorUnit, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint), True)

            Dim outBr As New Dictionary(Of Belnedex.DrawingObjects.SdoPoint, Branch)
            Dim tempiu As IndoorUnit = _ts_Schematic.IndoorUnits.ItemAt(0)
            ' Rows: the indoor unit is at y - 400, the first chain row 100 past it and the second
            ' 200 further. From a start y of 500 that gives 100, 200 and 400.
            drawYpoint += 100

            '左側の分岐菅
            Dim tempObj As Object
            For index As Integer = 0 To 1
                startTb = CType(indoorUnit.InItems(index), Tube)
                tempTb = _root.ObjectCreator.CreateTube(startTb.OwnerCollection)
                tempTb.Import(startTb, False)
                tempObj = startTb.InItems(0)

                If _
                    GetObjectType(tempObj) = ObjectTypeKeys.ライザー OrElse
                    GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.立上り立下がり Then

                    tempObj = ObjectNextItem(startTb.InItems(0), tempTb, False)
                End If

                verList = New List(Of Double())
                verList.Add(New Double() {tempiu.Shape.FunctionPoints.Item(index).Location.X, tempiu.Shape.FunctionPoints.Item(index).Location.Y})
                verList.Add(New Double() {tempiu.Shape.FunctionPoints.Item(index).Location.X, drawYpoint})
                verList.Add(New Double() {drawXpoint - 200, drawYpoint})

                Call DrawLine(verList, tempTb, startTb.IsMainTube)
                ' outBr is keyed by the row's start point. Its value is the object reached
                ' upstream of the inlet tube, which the loop below casts to Branch.
                outBr.Add(New Belnedex.DrawingObjects.SdoPoint(drawXpoint - 200, drawYpoint), tempObj)
                drawYpoint += 200

            Next

            ' Each chain restarts from its stored point, so x and y are reset per chain rather
            ' than carried over from the previous one.
            For Each ky As Belnedex.DrawingObjects.SdoPoint In outBr.Keys
                'Branchであること
                point = outBr.Item(ky)
                drawXpoint = ky.X
                drawYpoint = ky.Y

                Dim br As Branch
                Do
                    br = CType(point, Branch)
                    point = Nothing
                    Dim outOv As Boolean = False
                    For Each startTb In br.InItems
                        tempTb = _root.ObjectCreator.CreateTube(startTb.OwnerCollection)
                        tempTb.Import(startTb, False)
                        If GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.ライザー OrElse
                        GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.立上り立下がり Then

                            Call ObjectNextItem(startTb.InItems(0), tempTb, False)
                        End If

                        Select Case GetObjectType(startTb.InItems(0))
                            Case ObjectTypeKeys.室外機
                                If outOv Then
                                    verList = New List(Of Double())
                                    verList.Add(New Double() {drawXpoint, drawYpoint})
                                    verList.Add(New Double() {drawXpoint - 200, drawYpoint})
                                    verList.Add(New Double() {drawXpoint - 200, drawYpoint + 100})

                                    Call DrawLine(verList, tempTb, startTb.IsMainTube)

                                    Dim ou As OutdoorUnit = CType(startTb.InItems(0), OutdoorUnit)
                                    Call ImportObject(ou, New Belnedex.DrawingObjects.SdoPoint(drawXpoint - 200, drawYpoint + 100), True)
                                Else
                                    verList = New List(Of Double())
                                    verList.Add(New Double() {drawXpoint, drawYpoint})
                                    verList.Add(New Double() {drawXpoint, (drawYpoint) + (100)})

                                    Call DrawLine(verList, tempTb, startTb.IsMainTube)

                                    Dim ou As OutdoorUnit = CType(startTb.InItems(0), OutdoorUnit)
                                    Call ImportObject(ou, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint + 100), True)

                                End If

                                outOv = True
                            Case ObjectTypeKeys.分岐菅
                                verList = New List(Of Double())
                                verList.Add(New Double() {drawXpoint, drawYpoint})
                                verList.Add(New Double() {drawXpoint - 200, drawYpoint})

                                Call DrawLine(verList, tempTb, startTb.IsMainTube)

                                '配列情報記録
                                point = startTb.InItems(0)

                        End Select
                    Next
                    drawXpoint -= 200
                Loop Until point Is Nothing
            Next


            _ts_Schematic.SetOutdoorUnit = _ts_Drawing.SetOutdoorUnit
        End Sub


        ''' <summary>
        ''' Layout for the large-capacity GHP groups. The indoor unit is placed 400 from the origin
        ''' row with its own function points, and every outdoor unit is placed on the origin row.
        ''' The indoor unit's inlet with the same index as the outdoor unit is drawn from function
        ''' point _index to that unit. Inlets and function points are read by the outdoor unit's
        ''' position, so the indoor unit needs one of each per outdoor unit.
        ''' </summary>
        Private Sub DrawSchematicShape_LargeCapacity(ByRef drawXpoint As Double, ByRef drawYpoint As Double)

            Dim startTb As Tube = Nothing
            Dim tempTb As Tube = Nothing
            Dim verList As List(Of Double()) = Nothing
            Dim indoorUnitList As Dictionary(Of Integer, Double()) = New Dictionary(Of Integer, Double())

            'IU

            drawYpoint -= 400
            '上に移動する必要がある
            Dim indoorUnit As IndoorUnit = _ts_Drawing.IndoorUnits.ItemAt(0)

            ImportObject(indoorUnit, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint), True)

            Dim tempiu As IndoorUnit = _ts_Schematic.IndoorUnits.ItemAt(0)

            drawYpoint += 400

            Dim _index As Integer = 0
            ' Before placement, each outdoor unit's x grows by 200 times its index, added to the x
            ' the previous unit left.
            For Each tempou As OutdoorUnit In _ts_Drawing.OutdoorUnits
                drawXpoint += 200 * _index

                ImportObject(tempou, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint), True)
                'INで五台同じくやればいいだけ


                startTb = CType(indoorUnit.InItems(_index), Tube)
                tempTb = _root.ObjectCreator.CreateTube(startTb.OwnerCollection)
                tempTb.Import(startTb, False)
                If _
                    GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.ライザー OrElse
                    GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.立上り立下がり Then

                    Call ObjectNextItem(startTb.InItems(0), tempTb, False)
                End If

                verList = New List(Of Double())

                verList.Add(New Double() {tempiu.Shape.FunctionPoints.Item(_index).Location.X, tempiu.Shape.FunctionPoints.Item(_index).Location.Y})

                ' Each tube leaves its function point and turns 200 past the point's y, less 20
                ' per index, then drops to its outdoor unit. Example: index 0 turns at the point's
                ' y + 200, index 1 at y + 180, so neighbouring horizontal runs sit on separate
                ' lines.
                verList.Add(New Double() {tempiu.Shape.FunctionPoints.Item(_index).Location.X, tempiu.Shape.FunctionPoints.Item(_index).Location.Y + 200 - (_index * 20)})
                verList.Add(New Double() {drawXpoint, tempiu.Shape.FunctionPoints.Item(_index).Location.Y + 200 - (_index * 20)})
                verList.Add(New Double() {drawXpoint, drawYpoint})

                Call DrawLine(verList, tempTb, startTb.IsMainTube)

                _index += 1
            Next

            _ts_Schematic.SetOutdoorUnit = _ts_Drawing.SetOutdoorUnit

        End Sub

        ''' <summary>
        ''' Layout for the 1600-size GHP groups, with outdoor units in pairs joined at a branch. For
        ''' each unit not yet handled, it places the unit and follows its out tube downstream to the
        ''' branch. It takes the branch's other inlet upstream to the partner unit and places that
        ''' one column further. The junction point and the branch's first outlet tube are stored.
        ''' After all pairs, the indoor unit is placed, and each stored tube is drawn from its
        ''' junction to one of the indoor unit's function points.
        ''' </summary>
        Private Sub DrawSchematicShape_LargeCapacity1600(ByRef drawXpoint As Double, ByRef drawYpoint As Double)

            Dim startTb As Tube = Nothing
            Dim tempTb As Tube = Nothing
            Dim verList As List(Of Double()) = Nothing
            Dim indoorUnitList As Dictionary(Of Belnedex.DrawingObjects.SdoPoint, Tube) = New Dictionary(Of Belnedex.DrawingObjects.SdoPoint, Tube)
            Dim workOutdorUnits As List(Of OutdoorUnit) = New List(Of OutdoorUnit)
            'ou
            For Each tempou As OutdoorUnit In _ts_Drawing.OutdoorUnits
                If workOutdorUnits.Contains(tempou) = False Then
                    ' The first pair sits at the starting y. Before each later pair, y moves by
                    ' 200 times the number of pairs already stored.
                    drawYpoint -= 200 * indoorUnitList.Count
                    ImportObject(tempou, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint), True)

                    startTb = CType(tempou.OutItems(0), Tube)
                    tempTb = _root.ObjectCreator.CreateTube(startTb.OwnerCollection)
                    tempTb.Import(startTb, False)
                    Dim tempObj As Object

                    If _
                        GetObjectType(startTb.OutItems(0)) = ObjectTypeKeys.ライザー OrElse
                        GetObjectType(startTb.OutItems(0)) = ObjectTypeKeys.立上り立下がり Then

                        tempObj = ObjectNextItem(startTb.OutItems(0), tempTb, True)
                    Else
                        tempObj = startTb.OutItems(0)
                    End If

                    verList = New List(Of Double())


                    ' The L from the first unit runs 80 (-100 + 20) to the junction row, then one
                    ' column further, where the partner's stub meets it.
                    verList.Add(New Double() {drawXpoint, drawYpoint})
                    verList.Add(New Double() {drawXpoint, drawYpoint - 100 + 20})
                    verList.Add(New Double() {drawXpoint + 200, drawYpoint - 100 + 20})

                    Call DrawLine(verList, tempTb, startTb.IsMainTube)

                    Dim br As Branch = CType(tempObj, Branch)

                    ' The other inlet is the first one that is not the tube just drawn. `tempTu Is
                    ' startTb = False` evaluates as (tempTu Is startTb) = False.
                    For Each tempTu As Tube In br.InItems

                        If tempTu Is startTb = False Then
                            startTb = tempTu
                            Exit For
                        End If
                    Next
                    tempTb = _root.ObjectCreator.CreateTube(startTb.OwnerCollection)
                    tempTb.Import(startTb, False)

                    If _
                        GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.ライザー OrElse
                        GetObjectType(startTb.InItems(0)) = ObjectTypeKeys.立上り立下がり Then

                        tempObj = ObjectNextItem(startTb.InItems(0), tempTb, False)
                    Else
                        tempObj = startTb.InItems(0)
                    End If

                    Dim tempOU2 As OutdoorUnit = tempObj
                    ImportObject(tempOU2, New Belnedex.DrawingObjects.SdoPoint(drawXpoint + 200, drawYpoint), True)

                    verList = New List(Of Double())


                    verList.Add(New Double() {drawXpoint + 200, drawYpoint})
                    verList.Add(New Double() {drawXpoint + 200, drawYpoint - 100 + 20})

                    Call DrawLine(verList, tempTb, startTb.IsMainTube)

                    ' The branch's first outlet tube is stored as it is, and is drawn later
                    ' without a scratch copy or riser merge.
                    indoorUnitList.Add(New Belnedex.DrawingObjects.SdoPoint(drawXpoint + 200, drawYpoint - 100 + 20), br.OutItems(0))
                    ' Both units are marked as handled, so the partner is skipped when the outer
                    ' loop reaches it.
                    workOutdorUnits.Add(tempou)
                    workOutdorUnits.Add(tempOU2)

                End If
            Next

            ' The indoor unit goes two columns past the last pair and 200 further in y.
            ' ImportObject returns the schematic indoor unit, whose function points are read
            ' below.
            drawXpoint += 400
            drawYpoint -= 200
            Dim indoorUnit As IndoorUnit = ImportObject(_ts_Drawing.IndoorUnits.ItemAt(0), New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint), True)


            'IUへの配管処理
            Dim workIndex As Integer = 1
            ' The first stored junction connects to function point 1 and the next one to function
            ' point 0.
            For Each workIndoorSdoPoint As KeyValuePair(Of Belnedex.DrawingObjects.SdoPoint, Tube) In indoorUnitList

                verList = New List(Of Double())
                verList.Add(New Double() {workIndoorSdoPoint.Key.X, workIndoorSdoPoint.Key.Y})
                verList.Add(New Double() {indoorUnit.Shape.FunctionPoints.Item(workIndex).Location.X, workIndoorSdoPoint.Key.Y})
                verList.Add(New Double() {indoorUnit.Shape.FunctionPoints.Item(workIndex).Location.X, indoorUnit.Shape.FunctionPoints.Item(workIndex).Location.Y})

                Call DrawLine(verList, workIndoorSdoPoint.Value, workIndoorSdoPoint.Value.IsMainTube)

                workIndex -= 1
            Next

            _ts_Schematic.SetOutdoorUnit = _ts_Drawing.SetOutdoorUnit

        End Sub

        ''' <summary>
        ''' Lays a chain along row y. Each tube becomes a horizontal segment from startX to the
        ''' current x, and each reducer or solenoid valve is placed at the current x and moves x on
        ''' by 200. The walk returns the first branch it meets so that the caller can lay it out.
        ''' Example: with startX 100 and x 500, tube, reducer, tube, branch draws 100 to 500, places
        ''' the reducer at 500, draws 500 to 700 and returns the branch with x at 700.
        ''' </summary>
        Private Function DrawHorizonPipe(ByVal startObject As Object, ByVal startX As Double, ByRef drawXpoint As Double, ByRef drawYpoint As Double) As Object

            Select Case GetObjectType(startObject)
                Case ObjectTypeKeys.配管
                    Dim t As Tube = CType(startObject, Tube)
                    Dim tempTb As Tube
                    tempTb = _root.ObjectCreator.CreateTube(t.OwnerCollection)
                    tempTb.Import(t, False)

                    Dim tempObj As Object = t.OutItems(0)
                    If GetObjectType(tempObj) = ObjectTypeKeys.ライザー OrElse GetObjectType(tempObj) = ObjectTypeKeys.立上り立下がり Then
                        tempObj = ObjectNextItem(t.OutItems(0), tempTb, True)
                    End If

                    Dim workList As New List(Of Double())

                    workList.Add(New Double() {startX, drawYpoint})
                    workList.Add(New Double() {drawXpoint, drawYpoint})

                    Call DrawLine(workList, tempTb, t.IsMainTube)

                    ' startX moves to the end of this segment, so the next tube, after any
                    ' fitting, starts there.
                    startX = drawXpoint

                    Return DrawHorizonPipe(tempObj, startX, drawXpoint, drawYpoint)

                Case ObjectTypeKeys.分岐菅
                    'Branchまできたらそこから系統図を作り始める
                    Return startObject
                Case ObjectTypeKeys.レデューサー
                    Dim re As Reducer = CType(startObject, Reducer)
                    ImportObject(startObject, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint))
                    drawXpoint += 200
                    Return DrawHorizonPipe(re.OutItems(0), startX, drawXpoint, drawYpoint)
                Case ObjectTypeKeys.電磁弁
                    Dim sv As SolenoidValve = CType(startObject, SolenoidValve)
                    ImportObject(startObject, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint))
                    drawXpoint += 200
                    Return DrawHorizonPipe(sv.OutItems(0), startX, drawXpoint, drawYpoint)
                Case Else
                    ' Any other object type ends the layout with an exception, which
                    ' ConvertSchematicSystem catches.
                    Throw New Exception
            End Select

        End Function

        ''' <summary>
        ''' Copies one drawing object into the schematic at pin and returns the new schematic
        ''' object. It returns Nothing for any type other than outdoor unit, indoor unit, solenoid
        ''' valve and reducer. Units get a new image shape on the schematic page. Valves and
        ''' reducers keep the shape they have after Import(…, True) and only get their size and pin
        ''' set.
        ''' </summary>
        Private Function ImportObject(ByVal item As Object, ByVal pin As Belnedex.DrawingObjects.SdoPoint, Optional ByVal setFunctionPointFlg As Boolean = False) As Object

            Dim resultObj As Object = Nothing

            Dim drawingCash As Dictionary(Of Comment, Object) = New Dictionary(Of Comment, Object)

            '作業用
            Dim workSdoWrapper As SdoWrapperBase = New SdoWrapperBase(_root)

            ' workSdoWrapper is a new SdoWrapperBase used here only for RefreshImageShapeImage.
            Select Case GetObjectType(item)
                Case ObjectTypeKeys.室外機
                    Dim oo As OutdoorUnit = CType(item, OutdoorUnit)

                    '系統に立てる
                    Dim addO As OutdoorUnit = _ts_Schematic.OutdoorUnits.Add(oo.Key)
                    ' The schematic unit keeps the drawing unit's Key, and Floor is cleared, as
                    ' for every object placed by this class.
                    addO.Import(oo)
                    addO.Floor = Nothing

                    Dim imageKey As String = oo.Master.ImageKey
                    Dim image As Image = _root.ImageManager.GetImage(imageKey)
                    ' The shape is created on the source shape's layer, and Import copies the
                    ' source shape's settings. The lines after it override the image, size (fixed
                    ' 80 x 60), pin (centred at pin) and angle (0), so the drawing's size and
                    ' rotation do not carry over.
                    addO.Shape = _ts_Schematic.SdoPage.Shapes.AddImage(pin, image, oo.Shape.LayerKey)
                    addO.Shape.Import(oo.Shape)
                    addO.Shape.Image = image
                    addO.Shape.Width = 80
                    addO.Shape.Height = 60
                    addO.Shape.PinTypeDirect = Belnedex.DrawingObjects.SdoShapePinTypes.CenterMiddle
                    addO.Shape.Pin = pin
                    addO.Shape.Angle = 0
                    addO.Shape.Refresh()
                    addO.Shape.Tag = addO


                    ' The image is refreshed from the Master's image key, or from the
                    ' MasterDivision's key when there is no Master.
                    If addO.Master IsNot Nothing Then
                        workSdoWrapper.RefreshImageShapeImage(addO.Shape, addO.Master.ImageKey)
                    ElseIf addO.MasterDivision IsNot Nothing Then
                        workSdoWrapper.RefreshImageShapeImage(addO.Shape, addO.MasterDivision.ImageKey)
                    End If

                    ' Key for the later re-adding: IndexOf + 1, moved up by one until it is free.
                    ' Example: IndexOf 2 with keys 3 and 4 already taken gives key 5.
                    If _outdoorUnitList.ContainsKey(oo.IndexOf + 1) Then
                        Dim subKey As Integer = 1
                        Do While True
                            If _outdoorUnitList.ContainsKey(oo.IndexOf + 1 + subKey) = False Then
                                _outdoorUnitList.Add(oo.IndexOf + 1 + subKey, oo.Key)
                                Exit Do
                            Else
                                subKey += 1
                            End If
                        Loop

                    Else
                        _outdoorUnitList.Add(oo.IndexOf + 1, oo.Key)
                    End If

                    resultObj = addO

                    Exit Select
                Case ObjectTypeKeys.室内機
                    Dim iu As IndoorUnit = CType(item, IndoorUnit)

                    '系統に立てる
                    Dim addI As IndoorUnit = _ts_Schematic.IndoorUnits.Add(iu.Key)
                    addI.Import(iu)
                    addI.Floor = Nothing

                    Dim imageKey As String = iu.Master.ImageKey
                    Dim image As Image = _root.ImageManager.GetImage(imageKey)
                    addI.Shape = _ts_Schematic.SdoPage.Shapes.AddImage(pin, image, iu.Shape.LayerKey)
                    addI.Shape.Import(iu.Shape)
                    addI.Shape.Image = image
                    addI.Shape.Width = 80
                    addI.Shape.Height = 60
                    addI.Shape.PinTypeDirect = Belnedex.DrawingObjects.SdoShapePinTypes.CenterMiddle
                    addI.Shape.Pin = pin
                    addI.Shape.Angle = 0
                    ' Used by the 850, 1600 and large-capacity layouts, which read
                    ' FunctionPoints(0) and (1) right after placing the indoor unit.
                    If setFunctionPointFlg Then
                        addI.Shape.FunctionPoints.Clear()
                        addI.Shape.FunctionPoints.Add(Belnedex.DrawingObjects.SdoFunctionPointTypes.ConnectPoint, addI.Shape.Pin.X - 10, addI.Shape.Pin.Y)
                        addI.Shape.FunctionPoints.Add(Belnedex.DrawingObjects.SdoFunctionPointTypes.ConnectPoint, addI.Shape.Pin.X + 10, addI.Shape.Pin.Y)
                    End If
                    addI.Shape.Refresh()
                    addI.Shape.Tag = addI

                    If addI.Master IsNot Nothing Then
                        workSdoWrapper.RefreshImageShapeImage(addI.Shape, addI.Master.ImageKey)
                    ElseIf addI.MasterDivision IsNot Nothing Then
                        workSdoWrapper.RefreshImageShapeImage(addI.Shape, addI.MasterDivision.ImageKey)
                    End If

                    ' Same probing as for outdoor units but keyed by the unit's Order: Order 4
                    ' with 4 already taken becomes 5.
                    If _indoorUnitList.ContainsKey(iu.Order) Then
                        Dim subKey As Integer = 1
                        Do While True
                            If _indoorUnitList.ContainsKey(iu.Order + subKey) = False Then
                                _indoorUnitList.Add(iu.Order + subKey, iu.Key)
                                Exit Do
                            Else
                                subKey += 1
                            End If
                        Loop

                    Else
                        _indoorUnitList.Add(iu.Order, iu.Key)
                    End If

                    resultObj = addI

                    Exit Select
                Case ObjectTypeKeys.電磁弁
                    Dim sv As SolenoidValve = CType(item, SolenoidValve)
                    '系統に立てる
                    Dim addS As SolenoidValve = _ts_Schematic.SolenoidValves.Add(sv.Key)
                    ' Valves and reducers get a 15 x 15 shape. No shape is created here; the one
                    ' present after Import(…, True) is moved to pin.
                    addS.Import(sv, True)
                    addS.Floor = Nothing
                    addS.Shape.Width = 15
                    addS.Shape.Height = 15
                    addS.Shape.Pin = pin
                    addS.Shape.Refresh()
                    addS.Shape.Tag = addS

                    resultObj = addS

                    Exit Select
                Case ObjectTypeKeys.レデューサー
                    Dim re As Reducer = CType(item, Reducer)
                    '系統に立てる
                    Dim addR As Reducer = _ts_Schematic.Reducers.Add(re.Key)
                    addR.Import(re, True)
                    addR.Floor = Nothing
                    addR.Shape.Width = 15
                    addR.Shape.Height = 15
                    addR.Shape.Pin = pin
                    addR.Shape.Refresh()
                    addR.Shape.Tag = addR

                    resultObj = addR

                    Exit Select
            End Select
            Return resultObj

        End Function

        ''' <summary>
        ''' Adds one schematic tube, drawn as a right-angle polyline through vertexesList, with its
        ''' data imported from tempTb. Each tube created here is recorded with its tempTb in
        ''' _tubePairList.
        ''' </summary>
        Private Sub DrawLine(ByVal vertexesList As List(Of Double()), ByVal tempTb As Tube, ByVal mainFlg As Boolean)
            'Tempをインポート
            Dim bufTb As Tube

            bufTb = _ts_Schematic.Tubes.Add()

            If _tubePairList.ContainsKey(bufTb) = False Then
                _tubePairList.Add(bufTb, tempTb)
            End If


            ' Import copies the scratch tube's merged length and valve data. The length is then
            ' rounded to one decimal with halves away from zero, so 12.25 becomes 12.3.
            bufTb.Import(tempTb, False)
            bufTb.Length = Math.Round(bufTb.Length, 1, MidpointRounding.AwayFromZero)
            bufTb.Floor = Nothing

            ' The polyline and the tube refer to each other through Tag and Shape;
            ' refreshReducerAngle reaches polylines through Shape.
            Dim sdoLine As Belnedex.DrawingObjects.SdoPolylineShape = _ts_Schematic.SdoPage.Shapes.AddRightAnglePolylineShape(1)

            sdoLine.Tag = bufTb

            bufTb.Shape = sdoLine

            ' A main-flagged source makes this tube the schematic's MainTube; when several are
            ' drawn, the last one set stays.
            If mainFlg Then
                bufTb.IsMainTube = True
                _ts_Schematic.MainTube = bufTb
            End If
            ''Initialize

            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(sdoLine, PpgGlobalModule.InputModeTypes.冷媒配管)

            ' Vertices are added in list order after the line is initialized as a 冷媒配管 polyline;
            ' each entry is {x, y}.
            Dim n As Integer = 0
            Do Until n > vertexesList.Count - 1
                sdoLine.Vertexes.Add(vertexesList.Item(n)(0), vertexesList.Item(n)(1))
                n += 1
            Loop

            sdoLine.Refresh()


        End Sub

        ''' <summary>配管を辿って機器を取得する
        ''' </summary>
        ''' <param name="targetItem">現在の機器（取得するものは配管・型番関連の機器</param>
        ''' <param name="firstFlg">始点ならTrue　始点でなくても良い場合はFalse</param>
        ''' <remarks></remarks>
        Private Function ObjectNextItem(ByVal targetItem As Object, ByRef tempTb As Tube, ByVal toDownstream As Boolean,
                             Optional ByVal firstFlg As Boolean = True) As Object
            Dim resultObj As Object = targetItem

            Dim targetType As ObjectTypeKeys = GetObjectType(targetItem)


            Select Case targetType
                Case ObjectTypeKeys.ライザー
                    Dim riser As Riser = CType(targetItem, Riser)
                    Dim connectRiser As Riser = riser.ConnectedRiser
                    ' For a riser, the vertical part is GetBetweenRiserHeight, and the next tube
                    ' is taken from ConnectedRiser rather than from this riser.
                    tempTb.Length += riser.GetBetweenRiserHeight

                    Dim nextTb As Tube
                    If toDownstream Then
                        nextTb = CType(connectRiser.OutItems(0), Tube)
                    Else
                        nextTb = CType(connectRiser.InItems(0), Tube)
                    End If
                    tempTb.Length += nextTb.Length

                    ' Valve data is copied only when the next tube has it set, so a flag already
                    ' on tempTb is not cleared by a later tube without one.
                    If nextTb.BallValveConnected Then
                        tempTb.BallValveConnected = nextTb.BallValveConnected
                        tempTb.BallValveMaster = nextTb.BallValveMaster
                        tempTb.BallValvePosIndex = nextTb.BallValvePosIndex

                    End If

                    If nextTb.EEEValveConnected Then
                        tempTb.EEEValveConnected = nextTb.EEEValveConnected
                        tempTb.EEEValveMaster = nextTb.EEEValveMaster
                        tempTb.EEEValvePosIndex = nextTb.EEEValvePosIndex

                    End If
                    If nextTb.RAPValveConnected Then
                        tempTb.RAPValveConnected = nextTb.RAPValveConnected
                        tempTb.RAPValveMaster = nextTb.RAPValveMaster
                        tempTb.RAPValvePosIndex = nextTb.RAPValvePosIndex

                    End If
                    ' The cleanless piping kit data is carried over only in 国内 application mode.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso nextTb.CleanlessPipingKitConnected Then
                        tempTb.CleanlessPipingKitConnected = nextTb.CleanlessPipingKitConnected
                        tempTb.CleanlessPipingKitPosIndex = nextTb.CleanlessPipingKitPosIndex
                        tempTb.CleanlessPipingKitMaster = nextTb.CleanlessPipingKitMaster
                    End If

                    ' Renewal pipe data comes only from the tube past the first riser or up/down
                    ' piece, because recursive calls pass firstFlg as False.
                    If firstFlg Then
                        ''リニューアル配管情報
                        tempTb.RenewalGazPipe = nextTb.RenewalGazPipe
                        tempTb.RenewalDischargePipe = nextTb.RenewalDischargePipe
                        tempTb.RenewalLiquidPipe = nextTb.RenewalLiquidPipe
                    End If

                    If toDownstream Then

                        Select Case GetObjectType(nextTb.OutItems(0))

                            Case ObjectTypeKeys.ライザー, ObjectTypeKeys.立上り立下がり

                                resultObj = ObjectNextItem(nextTb.OutItems(0), tempTb, True, False)
                            Case Else
                                resultObj = nextTb.OutItems(0)
                        End Select
                    Else

                        Select Case GetObjectType(nextTb.InItems(0))

                            Case ObjectTypeKeys.ライザー, ObjectTypeKeys.立上り立下がり

                                resultObj = ObjectNextItem(nextTb.InItems(0), tempTb, False, False)
                            Case Else
                                resultObj = nextTb.InItems(0)
                        End Select

                    End If
                Case ObjectTypeKeys.立上り立下がり
                    Dim ud As UpDown = CType(targetItem, UpDown)

                    ' Up/down pieces add the absolute UpDownHeight, so height adds to the length
                    ' whichever direction the piece goes. The next tube is read from the piece
                    ' itself.
                    tempTb.Length += Math.Abs(ud.UpDownHeight)


                    Dim nextTb As Tube
                    If toDownstream Then
                        nextTb = CType(ud.OutItems(0), Tube)
                    Else
                        nextTb = CType(ud.InItems(0), Tube)
                    End If

                    tempTb.Length += nextTb.Length

                    If nextTb.BallValveConnected Then
                        tempTb.BallValveConnected = nextTb.BallValveConnected
                        tempTb.BallValveMaster = nextTb.BallValveMaster
                        tempTb.BallValvePosIndex = nextTb.BallValvePosIndex

                    End If

                    If nextTb.EEEValveConnected Then
                        tempTb.EEEValveConnected = nextTb.EEEValveConnected
                        tempTb.EEEValveMaster = nextTb.EEEValveMaster
                        tempTb.EEEValvePosIndex = nextTb.EEEValvePosIndex

                    End If
                    If nextTb.RAPValveConnected Then
                        tempTb.RAPValveConnected = nextTb.RAPValveConnected
                        tempTb.RAPValveMaster = nextTb.RAPValveMaster
                        tempTb.RAPValvePosIndex = nextTb.RAPValvePosIndex

                    End If
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso nextTb.CleanlessPipingKitConnected Then
                        tempTb.CleanlessPipingKitConnected = nextTb.CleanlessPipingKitConnected
                        tempTb.CleanlessPipingKitPosIndex = nextTb.CleanlessPipingKitPosIndex
                        tempTb.CleanlessPipingKitMaster = nextTb.CleanlessPipingKitMaster
                    End If

                    If firstFlg Then
                        ''リニューアル配管情報
                        tempTb.RenewalGazPipe = nextTb.RenewalGazPipe
                        tempTb.RenewalDischargePipe = nextTb.RenewalDischargePipe
                        tempTb.RenewalLiquidPipe = nextTb.RenewalLiquidPipe
                    End If

                    If toDownstream Then

                        Select Case GetObjectType(nextTb.OutItems(0))
                            Case ObjectTypeKeys.ライザー, ObjectTypeKeys.立上り立下がり

                                resultObj = ObjectNextItem(nextTb.OutItems(0), tempTb, True, False)
                            Case Else
                                resultObj = nextTb.OutItems(0)
                        End Select
                    Else

                        Select Case GetObjectType(nextTb.InItems(0))
                            Case ObjectTypeKeys.ライザー, ObjectTypeKeys.立上り立下がり

                                resultObj = ObjectNextItem(nextTb.InItems(0), tempTb, False, False)
                            Case Else
                                resultObj = nextTb.InItems(0)
                        End Select
                    End If

            End Select

            Return resultObj

        End Function

        ''' <summary>
        ''' Sets each schematic reducer's image and angle from the finished polylines. A reducer
        ''' whose first inlet is a tube is turned to follow that tube's last segment; any other
        ''' reducer gets the top-facing image.
        ''' </summary>
        Private Sub refreshReducerAngle()

            For Each re As Reducer In _ts_Schematic.Reducers
                Dim sdoImg As Belnedex.DrawingObjects.SdoImageShape = CType(re.Shape, Belnedex.DrawingObjects.SdoImageShape)
                If re.InItems.Count > 0 AndAlso TypeOf re.InItems(0) Is Tube Then
                    Dim tb As Tube = CType(re.InItems(0), Tube)
                    Dim startPoint As Belnedex.DrawingObjects.SdoPoint = New Belnedex.DrawingObjects.SdoPoint
                    Dim nextPoint As Belnedex.DrawingObjects.SdoPoint = New Belnedex.DrawingObjects.SdoPoint
                    ' The reducer sits at one end of its inlet tube's polyline. The end matching
                    ' its pin, together with the neighbouring vertex, gives the direction.
                    If tb.Shape.Vertexes.Item(0).Identical(re.Shape.Pin) Then
                        startPoint = tb.Shape.Vertexes.Item(0)
                        nextPoint = tb.Shape.Vertexes.Item(1)
                    Else
                        startPoint = tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1)
                        nextPoint = tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 2)
                    End If
                    sdoImg.Image = _root.ImageManager.GetImage("reducer_left")
                    ' The angle from GetLineAngle is converted from radians to degrees, so π / 2
                    ' becomes 90.
                    sdoImg.Angle = Belnedex.DrawingObjects.SdoTools.GetLineAngle(nextPoint, startPoint) * 180 / Math.PI
                Else
                    ' A reducer without a tube inlet gets the top-facing image and keeps its
                    ' current Angle.
                    sdoImg.Image = _root.ImageManager.GetImage("reducer_top")
                End If
                sdoImg.Refresh()
            Next
        End Sub

        ''' <summary>エラーがあった後の系統図描画処理</summary>
        Private Sub AfterErrorInstalled(ByVal drawXpoint As Double, ByVal drawYpoint As Double)

            ' The parameters are ByVal copies of the caller's point. x restarts at 100, and y
            ' moves one row on from where the failed layout stopped.
            drawXpoint = 100
            drawYpoint -= 200

            ' Tubing objects are cleared first. Units whose keys the schematic's collections still
            ' hold are skipped by the key checks below.
            _ts_Schematic.Drawing.ClearTubingObjects()
            Dim drawed As Boolean = False

            For Each oo As OutdoorUnit In _ts_Drawing.OutdoorUnits

                If _ts_Schematic.OutdoorUnits.Contains(oo.Key) = False Then
                    'アウトオブランク/アウトオブレンジ

                    'Shape作製
                    ImportObject(oo, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint))

                    ' Grid fill: x steps by 200 until it reaches CanvasBlockCount * 200, then
                    ' wraps to 100 on the next row. Example: 3 blocks give columns 100, 300, 500
                    ' and 700 before the wrap, since 500 < 600 still steps.
                    If drawXpoint < (_ts_Schematic.CanvasBlockCount * (200)) Then
                        drawXpoint += 200
                    Else
                        drawXpoint = 100
                        drawYpoint -= 200
                    End If

                    drawed = True

                    'ポイント進める
                End If
            Next

            '室外機台数が１の場合FunctionPointの数が合わなくなるため
            If _ts_Drawing.OutdoorUnits.Count > 1 Then
                _ts_Schematic.SetOutdoorUnit = _ts_Drawing.SetOutdoorUnit
            End If

            ' Indoor units start on a fresh row only if at least one outdoor unit was placed
            ' above.
            If drawed Then
                '二段目へ
                drawXpoint = 100
                drawYpoint -= 200
                drawed = False
            End If

            '1段開けてから機器を生成する
            For Each iu As IndoorUnit In _ts_Drawing.IndoorUnits

                ' Indoor units use the same key check and grid stepping as the outdoor units.
                If _ts_Schematic.IndoorUnits.Contains(iu.Key) = False Then
                    'アウトオブランク/アウトオブレンジ


                    'Shape作製
                    ImportObject(iu, New Belnedex.DrawingObjects.SdoPoint(drawXpoint, drawYpoint))


                    If drawXpoint < (_ts_Schematic.CanvasBlockCount * (200)) Then
                        drawXpoint += 200
                    Else
                        drawXpoint = 100
                        drawYpoint -= 200
                    End If

                    'ポイント進める
                End If
            Next

        End Sub


    End Class
End Namespace

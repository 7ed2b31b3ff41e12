' Re-derives the catalogue entries (masters) for the pipes, valves, branches, reducers and joints
' of one tubing system, draws pipe accessories, sets unit connection points and rebuilds the
' labels on the drawing's page. RefreshModelNumbers works on the document objects held by
' _tubingSystem and on the FixedDatas lookup tables. The masters it assigns are what
' GenerateTubingAccessories and RefreshInformationLayer read back when drawing, so label text
' follows whatever sizes were last refreshed. Labels are tied to their source through Comment
' objects in _tubingSystem.Comments, which carry a shape, a status key and usually an owner
' object, so a later refresh updates an existing text in place instead of adding a duplicate.
' Shapes that are simply regenerated live on reserved layers that are emptied by layer key at the
' start of each pass.
Imports Lorvolin.DocumentObjects
Imports System.Drawing.Imaging
Imports Lorvolin.FixedDataObjects
Imports Belnedex.DrawingObjects

''' <summary>
''' Each member here overrides a member of DocumentObjects.TubingSystemDrawing. Shared state is
''' reached through _root (main window, SDO wrapper, image, text and configuration services) and
''' _tubingSystem (the document objects and their SDO page).
''' </summary>
Public Class TubingSystemDrawing_OS
    Inherits DocumentObjects.TubingSystemDrawing
#Region "コンストラクタ"
    Sub New(ByVal ts As TubingSystem)
        MyBase.New(ts)
    End Sub
#End Region


#Region "型番再検索"
    ''' <summary>
    ''' 管、機器、バルブ等の型番を再検索する 出力用シートは組合せの判定をしない
    ''' </summary>
    Public Overrides Sub RefreshModelNumbers()

        Dim sdow As PPGDSSdoWrapper = _root.MainWindow.SdoWrapper
        Dim dPCA As New SdoPointAndCountArray

        ' Sum of the cooling capacity of every outdoor unit in the system. Later it caps the
        ' capacity given to a branch that is sized from its downstream indoor units. With two
        ' outdoor units of 28 the total is 56, so a branch whose indoor units add up to 60 is
        ' sized for 56, while a branch with indoor units adding up to 40 stays at 40.
        Dim totalCapacity As Double = 0
        ' Count is converted to Boolean, so the whole body runs only when the system has at least
        ' one outdoor unit. This covers tubes, valves, branches and reducer images alike; with no
        ' outdoor unit nothing is re-selected or redrawn.
        If _tubingSystem.OutdoorUnits.Count Then
            '室外機総容量取得
            For Each outdoorUnit As DocumentObjects.OutdoorUnit In _tubingSystem.OutdoorUnits
                ' Only the cooling capacity is summed; heating capacity plays no part in the
                ' branch sizing below.
                totalCapacity += outdoorUnit.GetCapacity(CoolHeatKeys.冷房)
            Next
            '室外機分岐配置可能サイズリスト作成
            Dim revIDtableKey As Integer = 0
            ' Maps a gas pipe size to the SizeUpFlg of the first matching row of the fixed
            ' NoUseTubeSize table. Only rows whose TableKey equals the division's TubingTableKey
            ' are taken, or rows with key 0 when the system has no division. ContainsKey keeps the
            ' first row for each size, so later rows with the same gas size are ignored.
            Dim baranceSizeList As New Dictionary(Of Double, Boolean)
            If _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                revIDtableKey = _tubingSystem.OutdoorUnitDivision.TubingTableKey
            End If
            For Each f_NotUseTubeSize As FixedDataObjects.FixedNoUseTubeSize In FixedDatas.TubeSizeTable_NotUseTubeSize.Values
                If f_NotUseTubeSize.TableKey = revIDtableKey Then
                    If baranceSizeList.ContainsKey(f_NotUseTubeSize.GasPipeSize) = False Then
                        baranceSizeList.Add(f_NotUseTubeSize.GasPipeSize, f_NotUseTubeSize.SizeUpFlg)
                    End If
                End If
            Next
            '配管等のサイズをオブジェクト内容に応じて設定する
            If _tubingSystem.MainTube IsNot Nothing Then
                ' The main tube is sized first because the other tubes may be capped to its
                ' BaseMaster below. If its gas size is in the table, ComplsionSizeUp is applied to
                ' it with that size's flag before any comparison happens.
                _tubingSystem.Drawing.SetTubeSize(_tubingSystem.MainTube)
                If _tubingSystem.MainTube.BaseMaster IsNot Nothing Then
                    If baranceSizeList.ContainsKey(_tubingSystem.MainTube.BaseMaster.GasPipeSize) Then
                        ComplsionSizeUp(_tubingSystem.MainTube, baranceSizeList(_tubingSystem.MainTube.BaseMaster.GasPipeSize))
                    End If
                End If
            End If
            ' Single pass over all tubes. Within each iteration the order matters: size the tube,
            ' cap it to the main tube, apply the table-driven size-up, then look up the valve
            ' masters, which therefore see the tube's final size.
            For Each tube As DocumentObjects.Tube In _tubingSystem.Tubes
                If tube.InItems.Count > 0 Then
                    ' A tube whose first inlet item is a reducer is skipped entirely here,
                    ' including its valves. Its BaseMaster is copied from the tube feeding the
                    ' reducer in the reducer pass further down.
                    If TypeOf (tube.InItems(0)) Is DocumentObjects.Reducer Then
                        Continue For
                    End If
                End If
                'メイン管は前述の方法ですでにサイズ設定されているので、
                'メイン管以外のサイズを設定する
                If tube.Equals(_tubingSystem.MainTube) = False Then
                    ' Every non-main tube is re-sized through SetTubeSize before the cap, so the
                    ' cap below compares a freshly selected size against the main tube.
                    _tubingSystem.Drawing.SetTubeSize(tube)
                End If

                '配管接続が室内機の場合、メイン管とサイズを合わせる
                If _tubingSystem.OperationMode <> OperationModeKeys.HR_Switching Then
                    If tube.IsConnectOutdoorUnit = False Then
                        If tube.Master IsNot Nothing And _tubingSystem.MainTube IsNot Nothing Then
                            If _tubingSystem.MainTube.Master IsNot Nothing Then
                                If tube.Type = TubeTypes._2Way Then 'メイン管の方が大きい場合には、その大きさに合わせる
                                    If tube.BaseMaster.GasPipeSize > _tubingSystem.MainTube.BaseMaster.GasPipeSize Or tube.BaseMaster.LiquidPipeSize > _tubingSystem.MainTube.BaseMaster.LiquidPipeSize Then
                                        tube.BaseMaster = _tubingSystem.MainTube.BaseMaster
                                    End If
                                ElseIf tube.Type = TubeTypes._3Way Then 'メイン管の方が大きい場合には、その大きさに合わせる
                                    ' 3-way tubes also compare the discharge size, so being larger
                                    ' than the main tube in gas, liquid or discharge is enough to
                                    ' replace the tube's BaseMaster with the main tube's.
                                    If tube.BaseMaster.GasPipeSize > _tubingSystem.MainTube.BaseMaster.GasPipeSize Or tube.BaseMaster.LiquidPipeSize > _tubingSystem.MainTube.BaseMaster.LiquidPipeSize Or tube.BaseMaster.DischargePipeSize > _tubingSystem.MainTube.BaseMaster.DischargePipeSize Then
                                        tube.BaseMaster = _tubingSystem.MainTube.BaseMaster
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' The table-driven size-up runs after the cap, so a capped tube is looked up by
                ' the main tube's gas size. The main tube is excluded here because it was already
                ' handled before the loop.
                If tube.Equals(_tubingSystem.MainTube) = False Then
                    If tube.BaseMaster IsNot Nothing Then
                        If baranceSizeList.ContainsKey(tube.BaseMaster.GasPipeSize) Then
                            ComplsionSizeUp(tube, baranceSizeList(tube.BaseMaster.GasPipeSize))
                        End If
                    End If
                End If

                ' Valve masters are re-resolved only for the valve kinds flagged on the tube. A
                ' tube without a given flag keeps whatever master it had for that kind.
                If tube.BallValveConnected Then
                    tube.BallValveMaster = _tubingSystem.FindBallValveMaster(tube)
                End If

                If tube.RAPValveConnected Then
                    tube.RAPValveMaster = _tubingSystem.FindRAPValveMaster(tube)
                End If

                If tube.EEEValveConnected Then
                    tube.EEEValveMaster = _tubingSystem.FindEEEValveMaster(tube)
                End If
            Next
            'VRF20の一部システムについては片方室内機だけからしか選択してこないため逆方向にも流す
            If _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.VRF20_Sys_P22_28_Cassette3way Then
                If _tubingSystem.IndoorUnits.Count = 4 Then
                    ' Holds the fixed tube entry used as the source size. It stays Nothing when no
                    ' ice storage unit has a tube as its first outlet item.
                    Dim iceTankIndoorUnit As FixedDataObjects.FixedTube = Nothing
                    For Each unit As DocumentObjects.IceThermalStorageUnit In _tubingSystem.IceThermalStorageUnits
                        If unit.OutItems.Count > 0 Then
                            ' Only the first outlet item of each unit is examined, and the scan
                            ' stops at the first unit whose outlet is a tube.
                            Select Case GetObjectType(unit.OutItems(0))
                                Case ObjectTypeKeys.配管
                                    iceTankIndoorUnit = CType(unit.OutItems(0), DocumentObjects.Tube).Master
                                    Exit For
                            End Select
                        End If
                    Next
                    If iceTankIndoorUnit IsNot Nothing Then
                        For Each tube As DocumentObjects.Tube In _tubingSystem.Tubes
                            ' Only tubes whose first inlet and first outlet items are both ice
                            ' thermal storage units are changed.
                            If tube.InItems.Count > 0 Then
                                If GetObjectType(tube.InItems(0)) = ObjectTypeKeys.氷蓄熱ユニット Then
                                    If tube.OutItems.Count > 0 Then
                                        If GetObjectType(tube.OutItems(0)) = ObjectTypeKeys.氷蓄熱ユニット Then
                                            ' The replacement BaseMaster is looked up in the fixed
                                            ' tube table by the source entry's gas and liquid
                                            ' sizes, with 0 passed as the third size.
                                            tube.BaseMaster = FixedDatas.Tubes.Find(iceTankIndoorUnit.GasPipeSize, iceTankIndoorUnit.LiquidPipeSize, 0)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            ' Runs after the main tube loop, so the upstream tube already has its size for this
            ' call. A tube whose first inlet item is a reducer copies the BaseMaster of the tube
            ' on the reducer's first inlet. If the reducer has no inlet, or its inlet is not a
            ' tube, the downstream tube keeps the size it had before this call.
            If _tubingSystem.Reducers.Count > 0 Then
                For Each tube As DocumentObjects.Tube In _tubingSystem.Tubes
                    If tube Is Nothing = False Then
                        If tube.InItems.Count > 0 Then
                            If TypeOf (tube.InItems(0)) Is DocumentObjects.Reducer Then
                                Dim reducer As DocumentObjects.Reducer = CType(tube.InItems(0), DocumentObjects.Reducer)
                                If reducer.InItems.Count > 0 Then
                                    If TypeOf (reducer.InItems(0)) Is DocumentObjects.Tube Then
                                        Dim preTube As DocumentObjects.Tube = CType(reducer.InItems(0), DocumentObjects.Tube)
                                        tube.BaseMaster = preTube.BaseMaster
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            '電磁弁
            For Each solenoidValve As DocumentObjects.SolenoidValve In _tubingSystem.SolenoidValves
                ' Solenoid valves are sized by _tubingSystem itself. Compound solenoid valves are
                ' sized only when _root reports GHP support.
                _tubingSystem.SetSolenoidValveSize(solenoidValve)
            Next

            '複合電磁弁
            If _root.GHPSupport Then
                For Each compoundSv As CompoundSolenoidValve In _tubingSystem.CompoundSolenoidValves
                    _tubingSystem.SetCompoundSolenoidValveSize(compoundSv)
                Next
            End If

            '三分岐
            Dim trmaster As FixedBranch = Nothing
            For Each tr As TripleBranch In _tubingSystem.TripleBranches
                If trmaster Is Nothing Then
                    For Each trm As FixedBranch In FixedDatas.Branches
                        If _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso trm.GroupKey = _tubingSystem.OutdoorUnitDivision.BranchGroupKey AndAlso trm.IsTriple Then
                            trmaster = trm
                            Exit For
                        End If
                    Next
                End If
                ' Assigned on every iteration, so without a division or a matching entry every
                ' triple branch gets Nothing as its master.
                tr.Master = trmaster
            Next

            '大小管
            For Each rd As Reducer In _tubingSystem.Reducers
                Dim shape As SdoImageShape = rd.Shape
                ' Each reducer's picture is chosen from the end segment of the tube on its first
                ' inlet. That tube needs at least two vertices for the segment to be read.
                If rd.InItems.Count > 0 AndAlso TypeOf rd.InItems(0) Is Tube Then
                    Dim vmin As SdoPoint = New SdoPoint
                    Dim vmax As SdoPoint = New SdoPoint

                    Dim preTube As Tube = rd.InItems(0)

                    ' If the tube's first vertex coincides with the reducer's pin, its first two
                    ' vertices are used, otherwise its last two. In both cases vmin is the end at
                    ' the reducer and vmax is the next vertex along the tube.
                    If preTube.Shape.Vertexes.Item(0).Identical(rd.Shape.Pin) Then
                        vmin = preTube.Shape.Vertexes.Item(0)
                        vmax = preTube.Shape.Vertexes.Item(1)
                    Else
                        vmin = preTube.Shape.Vertexes.Item(preTube.Shape.Vertexes.Count - 1)
                        vmax = preTube.Shape.Vertexes.Item(preTube.Shape.Vertexes.Count - 2)
                    End If

                    ' Equal X means a vertical segment. Example: reducer pin at (50,50) and
                    ' upstream vertices (50,50) then (50,80): the first vertex matches, X is equal
                    ' and 80 > 50, so 'reducer_top' is used. A horizontal segment with vmax.X
                    ' greater than vmin.X gives 'reducer_right'.
                    If vmin.X = vmax.X Then
                        '垂直
                        If vmax.Y > vmin.Y Then
                            '下→上
                            shape.Image = _root.ImageManager.GetImage("reducer_top")
                        Else
                            '上→下
                            shape.Image = _root.ImageManager.GetImage("reducer_bottom")
                        End If
                    Else
                        '水平
                        If vmax.X > vmin.X Then
                            '左→右
                            shape.Image = _root.ImageManager.GetImage("reducer_right")
                        Else
                            '右→左
                            shape.Image = _root.ImageManager.GetImage("reducer_left")
                        End If
                    End If
                Else
                    ' A reducer without a tube on its first inlet falls back to the 'reducer_top'
                    ' picture.
                    shape.Image = _root.ImageManager.GetImage("reducer_top")
                End If
                ' Refresh redraws the reducer with the image chosen above; it is called for every
                ' reducer.
                shape.Refresh()
            Next

            'ヘッダージョイント
            For Each hj As HeaderJoint In _tubingSystem.HeaderJoints
                ' Header joint masters come from SetHeaderSize, which receives the joint itself.
                hj.Master = SetHeaderSize(hj)
            Next
            '分岐
            For Each branch As Branch In _tubingSystem.Branches
                ' Capacity handed to SetBranchSize. It is chosen in up to three steps, each tried
                ' only while the value is still 0: the set outdoor unit's rating, the sum of all
                ' upstream outdoor units, or the downstream indoor units capped by totalCapacity.
                Dim totalIndoorCapacity As Double = 0
                Dim isTopOOConnect As Boolean = False
                'IDUをグロス容量に合わせた場合分岐にODU容量を与える
                If _tubingSystem.OutdoorUnits.Count > 1 Then
                    isTopOOConnect = branch.IsConnectOutdoorUnit
                End If
                'VRF20系のグロス容量による設定
                If isTopOOConnect AndAlso Not _tubingSystem.SetOutdoorUnit Is Nothing Then
                    If branch.OutItems.Count > 0 Then
                        If TypeOf branch.OutItems(0) Is Tube Then
                            If branch.OutItems(0) Is _tubingSystem.MainTube Then
                                If _tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50 Then
                                    '接続室外機の50Hz数値
                                    totalIndoorCapacity = _tubingSystem.SetOutdoorUnit.Cool50Hz
                                Else
                                    '接続室外機の60Hz数値
                                    totalIndoorCapacity = _tubingSystem.SetOutdoorUnit.Cool60Hz
                                End If
                            End If
                        End If
                    End If
                End If
                ' Fallback: an outdoor-side branch sums the capacities of all outdoor units above
                ' it. Any other branch sums the indoor units below it, limited to totalCapacity.
                If totalIndoorCapacity = 0 Then
                    If isTopOOConnect Then
                        'すべての親系統の室外機容量を取得
                        totalIndoorCapacity = _tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(branch)
                    Else
                        totalIndoorCapacity = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(branch, False, Nothing)
                        If totalIndoorCapacity > totalCapacity Then 'IDU容量が室外機容量を超えた場合、室外機能力をそのままセットする
                            totalIndoorCapacity = totalCapacity
                        End If
                    End If
                End If

                ' SetBranchSize returns the master for the computed capacity. That master decides
                ' which picture is drawn below and what RefreshInformationLayer prints next to the
                ' branch.
                branch.Master = _tubingSystem.SetBranchSize(totalIndoorCapacity, branch)

                ' With a shape, the picture follows the new master: tees or branch image. A branch
                ' whose lookup returned Nothing keeps its current picture. Without a shape, the
                ' choice falls back to whether the branch is connected to an outdoor unit.
                If branch.Shape IsNot Nothing Then
                    If branch.Master IsNot Nothing Then
                        If branch.Master.IsTees Then
                            SetTeesImage(branch, True)
                        Else
                            SetBanchImage(branch)
                        End If
                    End If
                Else
                    If branch.IsConnectOutdoorUnit Then
                        SetTeesImage(branch, True)
                    Else
                        SetBanchImage(branch)
                    End If
                End If
            Next
        End If

    End Sub
#End Region

#Region "配管関連付属品取付"
    ''' <summary>
    ''' Redraws everything on the TubingAccessories layer. That is an optional balance line above a
    ''' row of outdoor units with its size caption, and the ball, RAP and EEE valve symbols centred
    ''' on each tube that carries them. The layer is emptied first, so repeated calls replace shapes
    ''' rather than add to them.
    ''' </summary>
    Public Overrides Sub GenerateTubingAccessories()

        _root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(_tubingSystem.SdoPage, ReservedLayerKeys.TubingAccessories)
        ' isOULower decides whether the balance line is drawn. For a VRF division it holds only
        ' for the VRF_LowerConnection group; for any other energy type it holds whenever there is
        ' a division. Either way at least two outdoor units are required, so linePoints below has
        ' at least two entries and Values(1) is valid.
        Dim isOULower As Boolean = False
        If _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
            If _tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.VRF Then
                If _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.VRF_LowerConnection Then
                    isOULower = _tubingSystem.OutdoorUnits.Count > 1
                End If
            Else
                isOULower = _tubingSystem.OutdoorUnits.Count > 1
            End If
        End If
        '室外機下段接続処理の場合は枝管の描画を行う
        If isOULower AndAlso _tubingSystem.OutdoorUnits.Typical.MasterDivision IsNot Nothing Then
            If _tubingSystem.OutdoorUnits.Typical.MasterDivision.BalancePipeSize.Length > 0 Then
                '配置可能サイズが設定されていれば、処理を行う
                Dim isSingleLine As Boolean = True
                Dim singlelineY As Double = 0
                For Each outdoorunit As OutdoorUnit In _tubingSystem.OutdoorUnits
                    If singlelineY = 0 Then
                        singlelineY = outdoorunit.Shape.Pin.Y
                    ElseIf outdoorunit.Shape.Pin.Y <> singlelineY Then
                        isSingleLine = False
                        Exit For
                    End If
                Next
                If isSingleLine Then
                    '外機が単一ライン上にある
                    Dim linePoints As New SortedList(Of Double, Double)
                    Dim startX As Double = Double.MaxValue
                    Dim endX As Double = 0
                    Dim lineX As Double = 0
                    Dim lineTop As Double = 0
                    Dim lineShape As SdoShape = Nothing

                    For Each outdoorunit As OutdoorUnit In _tubingSystem.OutdoorUnits
                        linePoints.Add(outdoorunit.Shape.Pin.X, outdoorunit.Shape.Pin.X)
                        ' Each unit gets a vertical stub 10 to the right of its pin, running from
                        ' the pin's Y to a point 40 less. All stubs share one lineTop because the
                        ' units sit on one row.
                        lineX = outdoorunit.Shape.Pin.X + 10
                        If lineX < startX Then
                            startX = lineX
                        End If
                        If lineX > endX Then
                            endX = lineX
                        End If
                        lineTop = outdoorunit.Shape.Pin.Y - 40
                        lineShape = _tubingSystem.SdoPage.Shapes.AddLine(lineX, outdoorunit.Shape.Pin.Y, lineX, lineTop, -1)
                        ' New lines get the equipment-mode line style and go on the
                        ' TubingAccessories layer, so the next call removes them again.
                        _root.MainWindow.SdoWrapper.InitializeSpgSdoLineShape(lineShape, InputModeTypes.Equipment, 0)
                        lineShape.LayerKey = ReservedLayerKeys.TubingAccessories
                        lineShape.Refresh()
                    Next

                    Dim lineLeftX As Double = 0
                    Dim lineRightX As Double = 0
                    ' lineLeftX and lineRightX hold the left and right X of each horizontal segment at
                    ' lineTop. Example with units at X 100, 200 and 300: segments run 110–195
                    ' and 205–295, plus an end piece 305–310.
                    For cntPoint As Integer = 0 To linePoints.Count - 1
                        ' The last index has no right neighbour, so it draws only a short piece
                        ' from 5 to 10 right of the last unit's X. The first left end moves 10
                        ' right and interior left ends move 5. Every right end except the last
                        ' moves 5 left, leaving gaps around the unit positions.
                        If cntPoint = linePoints.Count - 1 Then
                            lineLeftX = linePoints.Values(linePoints.Count - 1) + 5
                            lineRightX = linePoints.Values(linePoints.Count - 1) + 10
                        Else
                            lineLeftX = linePoints.Values(cntPoint)
                            lineRightX = linePoints.Values(cntPoint + 1)
                        End If
                        If cntPoint = 0 Then
                            lineLeftX += 10
                        ElseIf cntPoint < linePoints.Count - 1 Then
                            lineLeftX += 5
                        End If
                        If cntPoint < linePoints.Count - 1 Then
                            lineRightX -= 5
                        End If
                        ' Each segment is a horizontal line at lineTop from lineLeftX to
                        ' lineRightX, with the same style and layer as the stubs.
                        lineShape = _tubingSystem.SdoPage.Shapes.AddLine(lineLeftX, lineTop, lineRightX, lineTop, -1)
                        _root.MainWindow.SdoWrapper.InitializeSpgSdoLineShape(lineShape, InputModeTypes.Equipment, 0)
                        lineShape.LayerKey = ReservedLayerKeys.TubingAccessories
                        lineShape.Refresh()

                        ' With three or more units, a placeholder '[0]' label is written 30 right
                        ' of each interior unit's X at lineTop, in the debug text height and dark
                        ' green. The first and last units get none.
                        If linePoints.Count > 2 Then
                            If cntPoint <> 0 AndAlso cntPoint <> linePoints.Count - 1 Then
                                'テキスト座標
                                Dim msTextShape As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(linePoints.Values(cntPoint) + 30, lineTop, "[0]", ReservedLayerKeys.TubingAccessories)
                                msTextShape.PinType = SdoShapePinTypes.CenterBottom
                                msTextShape.TextFontName = _root.RootRunArgs.InformationFontName
                                msTextShape.TextFontHeight = CShort(_root.RootRunArgs.DebugTextBaseHeight)
                                msTextShape.TextColor = Color.DarkGreen
                                msTextShape.Refresh()
                            End If
                        End If

                    Next
                    'テキスト座標
                    Dim mtext As String = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 23) & " " _
                                        & _root.TextManager.GetFormattedText(50324, _tubingSystem.OutdoorUnits.Typical.MasterDivision.BalancePipeSize)
                    ' The caption joins a text resource with the formatted BalancePipeSize. It is
                    ' anchored centre-bottom at lineTop plus 5, midway between the two leftmost
                    ' units, so units at X 100 and 200 put its pin at X 150.
                    Dim textXY As New SdoPoint((linePoints.Values(0) + linePoints.Values(1)) / 2, lineTop + 5)
                    Dim addShape As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(textXY.X, textXY.Y, mtext, ReservedLayerKeys.TubingAccessories)

                    addShape.TextFontName = _root.RootRunArgs.InformationFontName
                    addShape.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
                    addShape.PinType = SdoShapePinTypes.CenterBottom
                    ' The pin is assigned again after the anchor type changes, keeping the caption
                    ' at the same computed point under the centre-bottom anchor.
                    addShape.Pin = New SdoPoint((linePoints.Values(0) + linePoints.Values(1)) / 2, lineTop + 5)
                    addShape.Refresh()
                End If
            End If
        End If

        ' Valves are laid out as a row centred on the tube's midpoint, always in the order ball,
        ' RAP, EEE. With n flagged valves the first starts 7.5 times n from the midpoint, and each
        ' following valve steps 15 further. Three valves on a horizontal tube with midpoint X 100
        ' go to X 77.5, 92.5 and 107.5; on a vertical tube with midpoint Y 100 they go to Y 122.5,
        ' 107.5 and 92.5.
        For Each tube As Tube In _tubingSystem.Tubes
            Dim setValveCount As Integer = 0
            If tube.BallValveConnected Then
                setValveCount += 1
            End If
            If tube.RAPValveConnected Then
                setValveCount += 1
            End If
            If tube.EEEValveConnected Then
                setValveCount += 1
            End If
            If setValveCount > 0 Then
                Dim middlePoint As SdoPoint
                Dim direction As LineDirectionKeys
                ' Only the Vertical direction is tested; any other value gets the horizontal
                ' layout and the '_h' image names.
                middlePoint = _root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(tube.Shape, direction, 0)
                If direction = LineDirectionKeys.Vertical Then
                    middlePoint.Y += 15 * setValveCount / 2
                Else
                    middlePoint.X -= 15 * setValveCount / 2
                End If
                If tube.BallValveConnected Then
                    Dim shape As Belnedex.DrawingObjects.SdoShape
                    ' Each symbol is tagged with a ShapeTagItem of the valve's object type whose
                    ' SubItem is the tube, linking the picture back to its tube.
                    shape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_tubingSystem.SdoPage.Shapes, middlePoint, If(direction = LineDirectionKeys.Vertical, "ballvalve_v", "ballvalve_h"), ObjectTypeKeys.ボールバルブ, ReservedLayerKeys.TubingAccessories)
                    shape.Tag = New ShapeTagItem(ObjectTypeKeys.ボールバルブ, Nothing) With {.SubItem = tube}
                    If direction = LineDirectionKeys.Vertical Then
                        middlePoint.Y -= 15
                    Else
                        middlePoint.X += 15
                    End If
                End If

                If tube.RAPValveConnected Then
                    Dim shape As Belnedex.DrawingObjects.SdoShape
                    Dim tagItem As ShapeTagItem
                    shape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_tubingSystem.SdoPage.Shapes, middlePoint, "rap_valve", ObjectTypeKeys.ガス管弁キット, ReservedLayerKeys.TubingAccessories)
                    tagItem = New ShapeTagItem(ObjectTypeKeys.ガス管弁キット, Nothing)
                    tagItem.SubItem = tube
                    shape.Tag = tagItem

                    If direction = LineDirectionKeys.Vertical Then
                        middlePoint.Y -= 15
                    Else
                        middlePoint.X += 15
                    End If

                    ' The RAP valve shape is also stored on the tube because
                    ' RefreshInformationLayer places the RAP valve label next to it. When the tube
                    ' has other valves but no RAP valve, the stored reference is cleared.
                    tube.RAPValveShape = shape
                Else
                    tube.RAPValveShape = Nothing
                End If

                If tube.EEEValveConnected Then
                    Dim shape As Belnedex.DrawingObjects.SdoShape
                    shape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_tubingSystem.SdoPage.Shapes, middlePoint, If(direction = LineDirectionKeys.Vertical, "eeevalve_v", "eeevalve_h"), ObjectTypeKeys.EEEバルブ, ReservedLayerKeys.TubingAccessories)
                    shape.Tag = New ShapeTagItem(ObjectTypeKeys.EEEバルブ, Nothing) With {.SubItem = tube}
                    If direction = LineDirectionKeys.Vertical Then
                        middlePoint.Y -= 15
                    Else
                        middlePoint.X += 15
                    End If
                End If
            End If
        Next

    End Sub
#End Region

#Region "ユニット操作点の設定"
    ''' <summary>
    ''' ユニットの機能点を設定する
    ''' </summary>
    ''' <param name="mode"></param>
    ''' <remarks>変更点： TubingSystemDrawingクラスに追加された仮想関数・オーバーライド</remarks>
    Public Overrides Sub RefreshUnitFunctionPoints(mode As InputModeTypes)

        ' Only the Equipment and General input modes rebuild points; in any other mode existing
        ' function points stay unchanged. Each outdoor unit gets one connect point at its pin.
        Select Case mode
            Case InputModeTypes.Equipment, InputModeTypes.General
                For Each outdoorunit As OutdoorUnit In _tubingSystem.OutdoorUnits
                    Dim unitShape As SdoImageShape = outdoorunit.Shape
                    ' Clearing first means repeated calls replace the points instead of
                    ' accumulating them.
                    unitShape.FunctionPoints.Clear()
                    unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X, unitShape.Pin.Y, 0, False, False, "")
                    unitShape.Refresh()
                    unitShape = Nothing
                Next
                ' Indoor units whose master division has TwinOutdoorUnit get two connect points,
                ' 10 left and 10 right of the pin. All other indoor units, including those without
                ' a master division, get a single point at the pin.
                For Each indoorUnit As IndoorUnit In _tubingSystem.IndoorUnits
                    Dim unitShape As SdoImageShape = indoorUnit.Shape
                    unitShape.FunctionPoints.Clear()
                    If indoorUnit.MasterDivision IsNot Nothing Then
                        If indoorUnit.MasterDivision.TwinOutdoorUnit Then
                            unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X - 10, unitShape.Pin.Y, 0, False, False, "")
                            unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X + 10, unitShape.Pin.Y, 0, False, False, "")
                        Else
                            unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X, unitShape.Pin.Y, 0, False, False, "")
                        End If
                    Else
                        unitShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, unitShape.Pin.X, unitShape.Pin.Y, 0, False, False, "")
                    End If
                    unitShape.Refresh()
                    unitShape = Nothing
                Next
        End Select

    End Sub
#End Region

#Region "再構築"
    ''' <summary>
    ''' 情報レイヤーのテキスト等を再構築する
    ''' </summary>
    Public Overrides Sub RefreshInformationLayer(Optional sdoMode As PPGDSSdoWrapper.SdoWrapperActionModeKeys = PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
        ' When _tubingSystem has AfterEditEventCancel set, the whole rebuild is skipped and every
        ' existing label stays as it is.
        If _tubingSystem.AfterEditEventCancel = True Then
            Exit Sub
        End If

        ' These layers hold shapes that are regenerated from scratch on every call, such as
        ' empty-connection frames, extension frames, elevation texts, and header joint, HR box,
        ' solenoid and RAP valve labels. Texts tied to Comment objects on other layers survive and
        ' are updated in place below.
        Dim reviseLayerKeys As New List(Of ReservedLayerKeys)
        reviseLayerKeys.Add(ReservedLayerKeys.TubingSystemCheckEmpty)
        reviseLayerKeys.Add(ReservedLayerKeys.GeneralIndoorTextExtention)
        reviseLayerKeys.Add(ReservedLayerKeys.GeneralIndoorTextScale)
        reviseLayerKeys.Add(ReservedLayerKeys.GeneralIndoorComments)
        reviseLayerKeys.Add(ReservedLayerKeys.TubingAccessoriesFreeLift)

        _root.MainWindow.SdoWrapper.RemoveShapesByLayerKeys(_tubingSystem.SdoPage, reviseLayerKeys)

        ' Prefix stripped from model texts: the PAC stock number prefix from the run arguments for
        ' a Heat_Source division, 'SGP-' for other divisions, and an empty prefix without a
        ' division. A text is shortened only when it is longer than the prefix and starts with it.
        ' With 'SGP-', the text 'SGP-X1' prints as 'X1', while 'SGP-' alone prints unchanged.
        Dim deliminator As String = ""
        If _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
            deliminator = If(_tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.Heat_Source, _root.RootRunArgs.StockNumberDefaultPrefix_PAC, "SGP-")
        End If

        ' Offsets for outdoor unit texts. Only unitTextOffset.Y is applied, to outdoor and ice
        ' storage model texts. Both variables are reloaded with indoor unit offsets further down.
        Dim unitTextOffset As SdoPoint = _root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.OutdoorUnit_ModelName)
        Dim unitModeTextOffset As SdoPoint = _root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.OutdoorUnit_DrawingNumber)

        If _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
            'システム名テキスト
            Dim nameExpandTextShape As SdoTextShape = Nothing
            'システムの領域を更新
            _tubingSystem.UpdateSystemBorder()
            'システム領域
            Dim systemRect As SdoRectRegion = _tubingSystem.BorderRect
            ' The system label is the system's 1-based position in its owner collection, padded to
            ' two digits, followed by its name: the first system, named A, reads '[01] A'.
            ' UpdateSystemBorder runs beforehand, so BorderRect reflects the current layout.
            Dim systemName As String = "[" & (_tubingSystem.OwnerCollection.IndexOf(_tubingSystem) + 1).ToString("00") & "] " & _tubingSystem.SystemName
            ' The label is created once, at the left-top of the border inset by 2.5 and filled
            ' with the paper colour. It is stored as NameComment with status TS_Name. Later calls
            ' only replace its text, so its position is kept.
            If _tubingSystem.NameComment Is Nothing Then
                nameExpandTextShape = _tubingSystem.SdoPage.Shapes.AddText(systemRect.X1, systemRect.Y2, systemName, -1)
                Dim unitTextBaseOffset As New SdoPoint(0, 0)
                unitTextBaseOffset.X = 0
                unitTextBaseOffset.Y = +20
                'システムの領域内左上に配置
                nameExpandTextShape.Pin = New SdoPoint(systemRect.X1 + 2.5, systemRect.Y2 - 2.5)
                nameExpandTextShape.PinType = SdoShapePinTypes.LeftTop
                nameExpandTextShape.TextFontName = _root.RootRunArgs.InformationFontName
                nameExpandTextShape.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
                nameExpandTextShape.TextColor = Color.Black
                'FillColor
                nameExpandTextShape.FillColor = SpgDrawingConfig.PaperColor
                nameExpandTextShape.LayerKey = ReservedLayerKeys.SystemInfoTexts

                nameExpandTextShape.Refresh()
                'NameCommentとTagの設定
                _tubingSystem.NameComment = _tubingSystem.Comments.Add
                _tubingSystem.NameComment.Shape = nameExpandTextShape
                _tubingSystem.NameComment.Status = CommentStatusKeys.TS_Name
                nameExpandTextShape.Tag = _tubingSystem.NameComment

            Else '以前にテキストが生成されていれば再利用

                nameExpandTextShape = _tubingSystem.NameComment.Shape
                nameExpandTextShape.Text = systemName
                nameExpandTextShape.Refresh()
            End If
        End If

        ' isOneTextLine makes the set outdoor unit's model name appear once, as the first line of
        ' the first outdoor unit that has both a shape and a master. CR LF follows it, so that
        ' unit's text has two lines.
        Dim isOneTextLine As Boolean = True

        For Each OutdoorUnit As OutdoorUnit In _tubingSystem.OutdoorUnits
            ' Texts are built only for outdoor units with both a shape and a master. The
            ' empty-connection frame further down is checked for every unit with a shape.
            If OutdoorUnit.Shape IsNot Nothing And OutdoorUnit.Master IsNot Nothing Then
                Dim pinPoint As New SdoPoint(OutdoorUnit.Shape.Pin.X, OutdoorUnit.Shape.Pin.Y)
                Dim commentTitle As Comment = Nothing
                Dim commentText As Comment = Nothing

                ' Finds this unit's existing drawing-number and model-number comments by status
                ' and owner identity; the scan stops once both are found. A comment that is not
                ' found leaves its variable Nothing, and a new text is created for it.
                For Each cmt As Comment In _tubingSystem.Comments
                    Select Case cmt.Status
                        Case CommentStatusKeys.OU_DrawingNo
                            If cmt.OwnerObject Is OutdoorUnit Then
                                commentTitle = cmt
                            End If
                        Case CommentStatusKeys.OU_ModelNumber
                            If cmt.OwnerObject Is OutdoorUnit Then
                                commentText = cmt
                            End If
                    End Select
                    If commentTitle IsNot Nothing And commentText IsNot Nothing Then
                        Exit For
                    End If
                Next

                Dim text As String = ""
                If isOneTextLine Then
                    isOneTextLine = False
                    '複数台の室外機システムの場合、先頭にセット型番を表示
                    If _tubingSystem.SetOutdoorUnit IsNot Nothing Then
                        text = _tubingSystem.SetOutdoorUnit.ModelName & vbCrLf
                    End If
                End If

                ' The unit text is the unit's 1-based index in parentheses followed by the
                ' prefix-stripped master text; the unit at index 1 with 'SGP-X1' reads '(2) X1'.
                text &= "(" & (OutdoorUnit.IndexOf + 1).ToString & ") "
                If OutdoorUnit.Master.Text.Length > deliminator.Length AndAlso OutdoorUnit.Master.Text.StartsWith(deliminator) = True Then
                    text &= OutdoorUnit.Master.Text.Substring(deliminator.Length)
                Else
                    text &= OutdoorUnit.Master.Text
                End If
                Dim addShape As SdoTextShape = Nothing
                ' A new model text is placed at the pin, moved in Y by the model name offset. If
                ' it is wider than 200, its pin moves right by half the excess, so a width of 260
                ' shifts it by 30. An existing text only gets its new content and keeps its
                ' position.
                If commentText Is Nothing Then
                    pinPoint.Y += unitTextOffset.Y

                    addShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, text, ReservedLayerKeys.GeneralIndoorTextUniet)
                    If addShape.Width > 200 Then
                        pinPoint.X += (addShape.Width - 200) / 2
                        addShape.Pin = pinPoint
                    End If
                    addShape.PinType = SdoShapePinTypes.CenterBottom

                    addShape.TextFontName = _root.RootRunArgs.InformationFontName
                    addShape.TextFontHeight = CType(_root.RootRunArgs.NormalTextBaseHeight, Short)

                    commentText = _tubingSystem.Comments.Add
                    commentText.Shape = addShape
                    commentText.Status = CommentStatusKeys.OU_ModelNumber
                    commentText.OwnerObject = OutdoorUnit

                    addShape.Tag = commentText
                Else
                    addShape = commentText.Shape
                    addShape.Text = text
                End If

                addShape.Refresh()

                ' Drawing number texts follow the unit's DrawingNumber. They are created at the
                ' configured offset when missing and updated when present. When the number is
                ' empty, the text is removed together with its comment.
                If OutdoorUnit.DrawingNumber.Length > 0 Then
                    If commentTitle Is Nothing Then
                        pinPoint = OutdoorUnit.Shape.Pin
                        pinPoint.X += _root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.OutdoorUnit_DrawingNumber).X
                        pinPoint.Y += _root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.OutdoorUnit_DrawingNumber).Y

                        addShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, OutdoorUnit.DrawingNumber, ReservedLayerKeys.GeneralIndoorTextUniet)
                        commentTitle = _tubingSystem.Comments.Add
                        commentTitle.Shape = addShape
                        commentTitle.Status = CommentStatusKeys.OU_DrawingNo
                        commentTitle.OwnerObject = OutdoorUnit
                        addShape.Tag = commentTitle
                        addShape.TextFontName = _root.RootRunArgs.InformationFontName
                        addShape.TextFontHeight = CType(_root.RootRunArgs.NormalTextBaseHeight, Short)
                    Else
                        addShape = commentTitle.Shape
                        addShape.Text = OutdoorUnit.DrawingNumber
                    End If
                    addShape.Refresh()
                Else
                    If commentTitle IsNot Nothing Then
                        ' The comment is also taken out of Comments, so the next call does not
                        ' find it and recreates the text only if a number is set again.
                        _tubingSystem.SdoPage.Shapes.Remove(commentTitle.Shape, True)
                        _tubingSystem.Comments.Remove(commentTitle)
                    End If
                End If
            End If


            ' An outdoor unit with no outlet items gets a red frame on its exact bounds on the
            ' TubingSystemCheckEmpty layer. That layer is emptied at the start, so the frame
            ' disappears on the next call once the unit is connected.
            If OutdoorUnit.OutItems.Count = 0 AndAlso OutdoorUnit.Shape IsNot Nothing Then
                Dim leftBottomPoint As New SdoPoint(OutdoorUnit.Shape.RectRegion.X1, OutdoorUnit.Shape.RectRegion.Y2)
                Dim rightTopPoint As New SdoPoint(OutdoorUnit.Shape.RectRegion.X2, OutdoorUnit.Shape.RectRegion.Y1)
                Dim rectShape As SdoRectangleShape = _tubingSystem.SdoPage.Shapes.AddRectangle(leftBottomPoint, rightTopPoint, ReservedLayerKeys.TubingSystemCheckEmpty)
                rectShape.LineColor = Color.Red
                rectShape.LinePrintWidth.Items.Clear()
                rectShape.LineWidth = 3
                rectShape.Refresh()
            End If
        Next

        ' Ice thermal storage units get one model text each, with the same '(n) ' format and
        ' prefix rule, reused through the SU_ModelNumber comment. A unit with no outlet items gets
        ' a red frame inflated by 5 on every side.
        For Each iceThermalStorageUnit As DocumentObjects.IceThermalStorageUnit In _tubingSystem.IceThermalStorageUnits
            If iceThermalStorageUnit.Shape IsNot Nothing And iceThermalStorageUnit.Master IsNot Nothing Then
                Dim pinPoint As New SdoPoint(iceThermalStorageUnit.Shape.Pin.X, iceThermalStorageUnit.Shape.Pin.Y)
                Dim roomNameComment As Comment = Nothing

                For Each cmt As Comment In _tubingSystem.Comments
                    Select Case cmt.Status
                        Case CommentStatusKeys.SU_ModelNumber
                            If cmt.OwnerObject Is iceThermalStorageUnit Then
                                roomNameComment = cmt
                            End If
                    End Select
                    If roomNameComment IsNot Nothing Then
                        Exit For
                    End If
                Next

                Dim text As String = "(" & (iceThermalStorageUnit.IndexOf + 1).ToString & ") "
                If iceThermalStorageUnit.Master.Text.Length > deliminator.Length AndAlso iceThermalStorageUnit.Master.Text.StartsWith(deliminator) = True Then
                    text &= iceThermalStorageUnit.Master.Text.Substring(deliminator.Length)
                Else
                    text &= iceThermalStorageUnit.Master.Text
                End If
                Dim addShape As SdoTextShape = Nothing
                If roomNameComment Is Nothing Then
                    pinPoint.Y += unitTextOffset.Y
                    addShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, text, ReservedLayerKeys.GeneralIndoorTextUniet)

                    ' Ice storage model texts are anchored left-bottom, while outdoor unit model
                    ' texts are anchored centre-bottom.
                    addShape.PinType = SdoShapePinTypes.LeftBottom
                    addShape.TextFontName = _root.RootRunArgs.InformationFontName
                    addShape.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)

                    roomNameComment = _tubingSystem.Comments.Add
                    roomNameComment.Shape = addShape
                    roomNameComment.Status = CommentStatusKeys.SU_ModelNumber
                    roomNameComment.OwnerObject = iceThermalStorageUnit

                    addShape.Tag = roomNameComment
                Else
                    addShape = roomNameComment.Shape
                    addShape.Text = text
                End If

                addShape.Refresh()
            End If

            If iceThermalStorageUnit.OutItems.Count = 0 AndAlso iceThermalStorageUnit.Shape IsNot Nothing Then
                Dim leftBottomPoint As New SdoPoint(iceThermalStorageUnit.Shape.RectRegion.X1 - 5, iceThermalStorageUnit.Shape.RectRegion.Y2 + 5)
                Dim rightTopPoint As New SdoPoint(iceThermalStorageUnit.Shape.RectRegion.X2 + 5, iceThermalStorageUnit.Shape.RectRegion.Y1 - 5)
                Dim rectShape As SdoRectangleShape = _tubingSystem.SdoPage.Shapes.AddRectangle(leftBottomPoint, rightTopPoint, ReservedLayerKeys.TubingSystemCheckEmpty)
                rectShape.LineColor = Color.Red
                rectShape.LinePrintWidth.Items.Clear()
                rectShape.LineWidth = 3
                rectShape.Refresh()
            End If
        Next

        ' From here the offset variables hold indoor unit values; unitTextOffset is applied in
        ' both X and Y for indoor model texts.
        unitTextOffset = _root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_ModelName)
        unitModeTextOffset = _root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_DrawingNumber)
        Dim modelNameUnderErrorChars = New Char() {"-"c, "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c}
        For Each indoorUnit As IndoorUnit In _tubingSystem.IndoorUnits
            ' All texts for an indoor unit need both a shape and a master. The empty-connection
            ' frame and the capacity error mark below are evaluated for every indoor unit.
            If indoorUnit.Shape IsNot Nothing And indoorUnit.Master IsNot Nothing Then
                '座標復元用
                Dim pinPoint As New SdoPoint(indoorUnit.Shape.Pin.X, indoorUnit.Shape.Pin.Y)
                '図面番号
                Dim drawingNumberComment As Comment = Nothing
                '部屋名
                Dim roomNameComment As Comment = Nothing
                '型番
                Dim modelNameComment As Comment = Nothing

                ' Room name, drawing number and model number comments of this indoor unit are
                ' found in one pass; the scan stops once all three are found.
                For Each cmt As Comment In _tubingSystem.Comments
                    'commentが再利用可能なら再利用
                    Select Case cmt.Status
                        Case CommentStatusKeys.IU_RoomName
                            If cmt.OwnerObject Is indoorUnit Then
                                roomNameComment = cmt
                            End If
                        Case CommentStatusKeys.IU_DrawingNo
                            If cmt.OwnerObject Is indoorUnit Then
                                drawingNumberComment = cmt
                            End If
                        Case CommentStatusKeys.IU_ModelNumber
                            If cmt.OwnerObject Is indoorUnit Then
                                modelNameComment = cmt
                            End If
                    End Select
                    If drawingNumberComment IsNot Nothing And roomNameComment IsNot Nothing And modelNameComment IsNot Nothing Then
                        Exit For
                    End If
                Next
                '機器番号・型番
                Dim modelName As String = "("
                modelName &= (indoorUnit.IndexOf + 1).ToString & ")"
                indoorUnit.Master.Text.IndexOfAny(modelNameUnderErrorChars)
                ' The indoor model text has two lines: the 1-based index in parentheses, then the
                ' master text with the prefix removed under the same rule as outdoor units.
                If indoorUnit.Master.Text.Length > deliminator.Length AndAlso indoorUnit.Master.Text.StartsWith(deliminator) = True Then
                    modelName &= vbCrLf
                    modelName &= indoorUnit.Master.Text.Substring(deliminator.Length)
                Else
                    modelName &= vbCrLf
                    modelName &= indoorUnit.Master.Text
                End If
                Dim addShape As SdoTextShape = Nothing
                ' A new model text is offset from the pin by the indoor model name offset in both
                ' X and Y and anchored left-bottom. An existing one only has its text replaced.
                If modelNameComment Is Nothing Then
                    pinPoint.X += unitTextOffset.X
                    pinPoint.Y += unitTextOffset.Y

                    addShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, modelName, ReservedLayerKeys.GeneralIndoorTextUniet)
                    addShape.PinType = SdoShapePinTypes.LeftBottom

                    addShape.TextFontName = _root.RootRunArgs.InformationFontName
                    addShape.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
                    modelNameComment = _tubingSystem.Comments.Add
                    modelNameComment.Shape = addShape
                    modelNameComment.Status = CommentStatusKeys.IU_ModelNumber
                    modelNameComment.OwnerObject = indoorUnit
                    addShape.Tag = modelNameComment
                Else
                    addShape = modelNameComment.Shape
                    addShape.Text = modelName
                End If
                addShape.Refresh()
                '床面高さ
                modelName = "[" & indoorUnit.Elevation.ToString("0.0") & "]"
                ' The floor elevation label is rebuilt on every call on the GeneralIndoorTextScale
                ' layer, which was emptied above. It sits at pin Y minus 30 and uses one decimal,
                ' so an elevation of 2.5 prints as '[2.5]'. It is filled with the paper colour and
                ' sent to z-order 0.
                addShape = _tubingSystem.SdoPage.Shapes.AddText(indoorUnit.Shape.Pin.X, indoorUnit.Shape.Pin.Y - 30, modelName, ReservedLayerKeys.GeneralIndoorTextScale)
                addShape.TextFontName = _root.RootRunArgs.InformationFontName
                addShape.TextFontHeight = CShort(_root.RootRunArgs.InfomationTextBaseHeight)
                '背景色を用紙色に設定
                addShape.FillColor = SpgDrawingConfig.PaperColor
                addShape.TextColor = Color.DarkMagenta
                addShape.PinType = SdoShapePinTypes.LeftTop
                addShape.ZOrder(0)
                addShape.Refresh()

                '部屋名
                If indoorUnit.RoomName.Length > 0 Then
                    If roomNameComment Is Nothing Then
                        ' New room name texts go at the pin plus the IndoorUnit_RoomName offset.
                        pinPoint = indoorUnit.Shape.Pin
                        pinPoint.X += _root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_RoomName).X
                        pinPoint.Y += _root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_RoomName).Y


                        addShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, indoorUnit.RoomName, ReservedLayerKeys.GeneralIndoorTextUniet)
                        roomNameComment = _tubingSystem.Comments.Add
                        roomNameComment.Shape = addShape
                        roomNameComment.Status = CommentStatusKeys.IU_RoomName
                        roomNameComment.OwnerObject = indoorUnit
                        addShape.Tag = roomNameComment
                        addShape.TextFontName = _root.RootRunArgs.InformationFontName
                        addShape.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
                    Else
                        addShape = roomNameComment.Shape
                        addShape.Text = indoorUnit.RoomName
                    End If
                    addShape.Refresh()
                Else
                    If roomNameComment IsNot Nothing Then
                        _tubingSystem.SdoPage.Shapes.Remove(roomNameComment.Shape, True)
                        _tubingSystem.Comments.Remove(roomNameComment)
                    End If
                End If
                '図面番号
                If indoorUnit.DrawingNumber.Length > 0 Then
                    ' New drawing-number texts use the IndoorUnit_DrawingNumber offset.
                    If drawingNumberComment Is Nothing Then
                        pinPoint = indoorUnit.Shape.Pin
                        pinPoint.X += _root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_DrawingNumber).X
                        pinPoint.Y += _root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_DrawingNumber).Y

                        addShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, indoorUnit.DrawingNumber, ReservedLayerKeys.GeneralIndoorTextUniet)
                        drawingNumberComment = _tubingSystem.Comments.Add
                        drawingNumberComment.Shape = addShape
                        drawingNumberComment.Status = CommentStatusKeys.IU_DrawingNo
                        drawingNumberComment.OwnerObject = indoorUnit
                        addShape.Tag = drawingNumberComment
                        addShape.TextFontName = _root.RootRunArgs.InformationFontName
                        addShape.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)
                    Else
                        addShape = drawingNumberComment.Shape
                        addShape.Text = indoorUnit.DrawingNumber
                    End If
                    addShape.Refresh()
                Else
                    If drawingNumberComment IsNot Nothing Then
                        _tubingSystem.SdoPage.Shapes.Remove(drawingNumberComment.Shape, True)
                        _tubingSystem.Comments.Remove(drawingNumberComment)
                    End If
                End If

                ' An indoor unit with Extension set gets a dashed black rectangle over its exact
                ' bounds. It goes on the check layer, so it is rebuilt every time.
                If indoorUnit.Extension AndAlso indoorUnit.Shape IsNot Nothing Then
                    Dim unitExtender As SdoRectangleShape = _tubingSystem.SdoPage.Shapes.AddRectangle(indoorUnit.Shape.RectRegion.X1, indoorUnit.Shape.RectRegion.Y1, indoorUnit.Shape.RectRegion.X2, indoorUnit.Shape.RectRegion.Y2, -1)
                    unitExtender.LayerKey = ReservedLayerKeys.TubingSystemCheckEmpty
                    unitExtender.LineStyle = Drawing2D.DashStyle.Dash
                    unitExtender.LineColor = Color.Black
                    unitExtender.Refresh()
                End If
            End If

            ' Indoor units are flagged when they have no inlet items, rather than no outlet items,
            ' with a red frame inflated by 5.
            If indoorUnit.InItems.Count = 0 AndAlso indoorUnit.Shape IsNot Nothing Then
                Dim leftBottomPoint As New SdoPoint(indoorUnit.Shape.RectRegion.X1 - 5, indoorUnit.Shape.RectRegion.Y2 + 5)
                Dim rightTopPoint As New SdoPoint(indoorUnit.Shape.RectRegion.X2 + 5, indoorUnit.Shape.RectRegion.Y1 - 5)
                Dim rectShape As SdoRectangleShape = _tubingSystem.SdoPage.Shapes.AddRectangle(leftBottomPoint, rightTopPoint, ReservedLayerKeys.TubingSystemCheckEmpty)
                rectShape.LineColor = Color.Red
                rectShape.LinePrintWidth.Items.Clear()
                rectShape.LineWidth = 3
                rectShape.Refresh()
            End If

            ' A 20 by 20 exclamation image marks a capacity error. It is created at the shape's
            ' X2/Y1 corner, then re-pinned at X2 plus its own width and Y2. Its Tag is the indoor
            ' unit itself rather than a Comment.
            If indoorUnit.IsCapacityError Then
                Dim pinPoint As New SdoPoint(indoorUnit.Shape.RectRegion.X2, indoorUnit.Shape.RectRegion.Y1)
                Dim addShape As SdoImageShape = _tubingSystem.SdoPage.Shapes.AddImage(pinPoint, New SdoSize(20, 20), Properties.Resources.exclamation, ReservedLayerKeys.TubingSystemCheckEmpty)
                addShape.Pin = New SdoPoint(indoorUnit.Shape.RectRegion.X2 + addShape.Width, indoorUnit.Shape.RectRegion.Y2)
                addShape.Tag = indoorUnit
                addShape.ZOrder(0)
                addShape.Refresh()
            End If

        Next

        ' Branch labels live on the TubingSystemBranchMicroSwitch layer, which is not emptied
        ' here, so they are tracked through Br_Information comments and reused.
        For Each branch As Branch In _tubingSystem.Branches
            If branch.Shape IsNot Nothing And branch.Master IsNot Nothing Then
                Dim commentBranch As Comment = Nothing

                For Each cmt As Comment In _tubingSystem.Comments
                    Select Case cmt.Status
                        Case CommentStatusKeys.Br_Information
                            If cmt.OwnerObject Is branch Then
                                commentBranch = cmt
                                Exit For
                            End If
                    End Select
                Next
                ' The text depends on the document's AccessoriesDisplayMode. Code gives the
                ' master's 1-based index in brackets, Model gives the model name in brackets, and
                ' Hide leaves the text empty while still creating or updating the shape.
                Dim pinPoint As SdoPoint = New SdoPoint(branch.Shape.Pin.X, branch.Shape.Pin.Y + _root.RootRunArgs.DebugTextBaseHeight)
                Dim text As String = ""
                Dim outputModels As TextDisplayModes = _tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                Select Case outputModels
                    Case TextDisplayModes.Code
                        text = "[" & (branch.Master.IndexOf + 1).ToString & "]"
                    Case TextDisplayModes.Model
                        text = "[" & branch.Master.ModelName.ToString() & "]"

                    Case TextDisplayModes.Hide

                End Select

                If commentBranch Is Nothing Then
                    Dim addShape As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, text, ReservedLayerKeys.TubingSystemBranchMicroSwitch)
                    commentBranch = _tubingSystem.Comments.Add
                    commentBranch.Shape = addShape
                    commentBranch.Status = CommentStatusKeys.Br_Information
                    commentBranch.OwnerObject = branch
                    addShape.Tag = commentBranch
                    ' A new label goes to the left of the branch, anchored right-bottom, unless
                    ' the pin minus 30 falls below X 0; then it goes to the right, anchored
                    ' left-bottom. Pin X 20 gives X 25 with LeftBottom, and pin X 100 gives 95
                    ' with RightBottom. In both cases Y is the pin plus the debug text height plus
                    ' 5.
                    If pinPoint.X - 30 < 0 Then
                        pinPoint.X += +5
                        addShape.PinType = SdoShapePinTypes.LeftBottom
                    Else
                        pinPoint.X += -5
                        addShape.PinType = SdoShapePinTypes.RightBottom
                    End If
                    pinPoint.Y += +5

                    addShape.Pin = pinPoint
                    addShape.TextFontName = _root.RootRunArgs.InformationFontName
                    ' Branch labels use the debug text height minus 5, in dark green.
                    addShape.TextFontHeight = CShort(_root.RootRunArgs.DebugTextBaseHeight - 5)
                    addShape.TextColor = Color.DarkGreen
                    addShape.Refresh()
                Else
                    ' An existing branch label keeps its position and only gets the new text.
                    Dim addShape As SdoTextShape = commentBranch.Shape
                    addShape.Text = text
                    addShape.Refresh()
                End If
            End If
        Next

        For Each headerJoint As DocumentObjects.HeaderJoint In _tubingSystem.HeaderJoints
            If headerJoint.Shape IsNot Nothing And headerJoint.Master IsNot Nothing Then
                ' Header joint labels show the master's 1-based index in brackets. They are
                ' recreated each call at the pin plus 10 in X and 15 in Y, on the free-lift layer.
                Dim pinPoint As New SdoPoint(headerJoint.Shape.Pin.X, headerJoint.Shape.Pin.Y)
                pinPoint.X += 10
                pinPoint.Y += 15

                Dim text As String = "[" & (headerJoint.Master.IndexOf + 1).ToString & "]"
                Dim addShape As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, text, ReservedLayerKeys.TubingAccessoriesFreeLift)
                addShape.PinType = SdoShapePinTypes.LeftMiddle
                addShape.TextFontName = _root.RootRunArgs.InformationFontName
                addShape.TextFontHeight = CShort(_root.RootRunArgs.DebugTextBaseHeight)
                addShape.TextColor = Color.DarkGreen
                addShape.Refresh()
            End If
        Next

        ' HR box labels exist only when _root reports HR box support. The index in angle brackets
        ' is anchored left of the box pin by half the box width. It is shifted by -15 in Y for the
        ' TopRight and BottomLeft directions and by +20 otherwise.
        If _root.HRBoxSupported Then
            For Each b As DocumentObjects.HRBox In _tubingSystem.HRBoxes
                If b.Shape IsNot Nothing And b.Master IsNot Nothing Then
                    'Index
                    Dim centerPoint As New SdoPoint(b.Shape.Pin.X, b.Shape.Pin.Y)
                    centerPoint.X -= b.Shape.Width / 2
                    If b.Direction = HRBoxDirectionKeys.TopRight OrElse b.Direction = HRBoxDirectionKeys.BottomLeft Then
                        centerPoint.Y -= 15
                    Else
                        centerPoint.Y += 20
                    End If
                    Dim text As String = "<" & (b.Master.IndexOf + 1).ToString & ">"
                    Dim add As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(centerPoint.X, centerPoint.Y, text, ReservedLayerKeys.TubingAccessoriesFreeLift)
                    add.PinType = SdoShapePinTypes.LeftMiddle
                    add.TextFontName = _root.RootRunArgs.InformationFontName
                    add.TextFontHeight = CShort(_root.RootRunArgs.DebugTextBaseHeight)
                    add.TextColor = Color.DarkGreen

                    add.Refresh()
                    '管種:[間隔長さ]
                    If b.Master.SetFlag Then
                        text = ""
                        If b.Master.SetBetweenTube IsNot Nothing Then
                            text = b.Master.SetBetweenTube.Text
                        Else
                            text = "?"
                        End If
                        text &= ":[" & _tubingSystem.HRBoxBetweenLength.ToString & "]"
                        Dim pinPoint As New SdoPoint(b.Shape.Pin.X, b.Shape.Pin.Y)
                        pinPoint = b.Shape.Pin
                        Dim shape As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(b.Shape.Pin.X, b.Shape.Pin.Y + 5, text, ReservedLayerKeys.TubingAccessoriesFreeLift)
                        shape.PinType = SdoShapePinTypes.CenterBottom
                        shape.TextFontName = _root.RootRunArgs.InformationFontName
                        shape.TextFontHeight = _root.RootRunArgs.DebugTextBaseHeight
                        shape.TextColor = SpgDrawingConfig.RenewalText_Blue
                        shape.Refresh()
                    End If
                End If
            Next
        End If


        ' Solenoid valve labels are placed by the connected tube, checking the inlet tube first
        ' and then the outlet tube. If that tube's first segment is horizontal (its first two
        ' vertices share Y), the label moves 15 in Y; otherwise it moves -5 in X and 5 in Y. A
        ' valve with no tube moves -5 in X only.
        For Each solenoidValve As DocumentObjects.SolenoidValve In _tubingSystem.SolenoidValves
            If solenoidValve.Shape IsNot Nothing And solenoidValve.Master IsNot Nothing Then
                Dim pinPoint As New SdoPoint(solenoidValve.Shape.Pin.X, solenoidValve.Shape.Pin.Y)
                If solenoidValve.InItems.Count > 0 AndAlso TypeOf solenoidValve.InItems(0) Is DocumentObjects.Tube Then
                    Dim tube As DocumentObjects.Tube = DirectCast(solenoidValve.InItems(0), DocumentObjects.Tube)
                    If tube.Shape.Vertexes.Item(0).Y = tube.Shape.Vertexes.Item(1).Y Then
                        pinPoint.Y += 15
                    Else
                        pinPoint.X -= 5
                        pinPoint.Y += 5
                    End If
                ElseIf solenoidValve.OutItems.Count > 0 AndAlso TypeOf solenoidValve.OutItems(0) Is DocumentObjects.Tube Then
                    Dim tube As DocumentObjects.Tube = DirectCast(solenoidValve.OutItems(0), DocumentObjects.Tube)
                    If tube.Shape.Vertexes.Item(0).Y = tube.Shape.Vertexes.Item(1).Y Then
                        pinPoint.Y += 15
                    Else
                        pinPoint.X -= 5
                        pinPoint.Y += 5
                    End If
                Else
                    pinPoint.X -= 5
                End If
                Dim text As String = ""
                ' A master with Count above 1 and a non-zero ReferKey1 is shown through the
                ' referenced original solenoid valve with 'x2', so an original at index 3 in Code
                ' mode reads '<4>x2'. Otherwise the valve's own master is shown. Hide leaves the
                ' text empty, but a shape is still added.
                If solenoidValve.Master.Count > 1 AndAlso solenoidValve.Master.ReferKey1 <> 0 Then
                    Dim orgSolenoidValve As FixedDataObjects.FixedSolenoidValve = FixedDatas.SolenoidValves(solenoidValve.Master.ReferKey1)
                    Dim outputModels As TextDisplayModes = _tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                    Select Case outputModels
                        Case TextDisplayModes.Hide
                        Case TextDisplayModes.Code : text = "<" & (orgSolenoidValve.IndexOf + 1).ToString & ">x2"
                        Case TextDisplayModes.Model : text = "<" & orgSolenoidValve.ModelName.ToString & ">x2"
                    End Select
                Else
                    Dim outputModel As TextDisplayModes = _tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                    Select Case outputModel
                        Case TextDisplayModes.Code : text = "<" & (solenoidValve.Master.IndexOf + 1).ToString & ">"
                        Case TextDisplayModes.Model : text = "<" & solenoidValve.Master.ModelName.ToString & ">"
                        Case TextDisplayModes.Hide

                    End Select
                End If

                ' Solenoid labels are recreated on the free-lift layer each call and anchored at
                ' their right middle, so the text ends at the computed point.
                Dim addShape As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, text, ReservedLayerKeys.TubingAccessoriesFreeLift)
                addShape.PinType = SdoShapePinTypes.RightMiddle
                addShape.TextFontName = _root.RootRunArgs.InformationFontName
                addShape.TextFontHeight = CShort(_root.RootRunArgs.DebugTextBaseHeight)
                addShape.TextColor = Color.DarkGreen
                addShape.Refresh()
            End If
        Next

#Region "管径テキスト"

        'サイズテキスト
        Dim pin As Comment = Nothing
        'ガス管サイズ
        Dim pinG As Comment = Nothing
        '液管サイズ
        Dim pinL As Comment = Nothing
        '吐出管サイズ
        Dim pinD As Comment = Nothing

        '-----------------------------------------------------
        '3管式判定
        Dim _3way As Boolean = (_tubingSystem.OperationMode = OperationModeKeys.HR_Switching AndAlso _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.OutdoorUnitDivision.Is3way = True)
        ' テキストフォント設定
        Dim freezeFoneName As String = _root.RootRunArgs.InformationFontName
        ' Defaults for pipe size texts: the information font at its base height minus 5 for single
        ' labels, and the renewal font with a 2-way or 3-way height for split labels. Blue is used
        ' for normal text; red is used for a size whose NoMach or NoMatch flag is set on the tube.
        Dim freezeFontSize As Single = _root.RootRunArgs.InfomationTextBaseHeight - 5
        Dim rcolor As Color = SpgDrawingConfig.RenewalText_Blue
        Dim renewalFontName As String = SpgDrawingConfig.RenewalFontName
        Dim renewalFontHeight As Single = If(_3way, SpgDrawingConfig.RenewalFontHeight_3Way, SpgDrawingConfig.RenewalFontHeight_2Way)
        Dim xColor_ As Color = SpgDrawingConfig.RenewalText_Red

        ' Adopts the style of existing labels. The first tube whose size text differs from the
        ' defaults in font name or height supplies the font name and height, and outside 3-way
        ' also its colour, and the scan stops there. Tubes whose labels match the defaults are
        ' passed over, so new labels pick up a font that was changed on an earlier label.
        For Each tube As DocumentObjects.Tube In _tubingSystem.Tubes

            If tube.SizeText IsNot Nothing Then
                Dim shape As SdoTextShape = tube.SizeText.Shape
                '既存の管径テキストのフォントと高さを引き継ぐ
                If shape.TextFontName <> freezeFoneName Or shape.TextFontHeight <> freezeFontSize Then
                    freezeFoneName = shape.TextFontName
                    freezeFontSize = shape.TextFontHeight
                    renewalFontHeight = shape.TextFontHeight
                    If _3way = False AndAlso rcolor <> shape.TextColor Then
                        rcolor = shape.TextColor
                    End If
                    Exit For
                End If
            End If
        Next
        '-----------------------------------------------------

        ' 管中央座標取得ループスタート
        For Each tube As DocumentObjects.Tube In _tubingSystem.Tubes
            ' For each tube with a shape: compute the text, then create or update the main label
            ' and, in HR switching, the separate gas, liquid and discharge labels placed next to
            ' it.
            Dim textPoint As SdoPoint
            Dim direction As LineDirectionKeys
            If tube.Shape IsNot Nothing Then
                textPoint = _root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(tube.Shape, direction, 0)

                'サイズテキスト
                Dim commentShape As SdoTextShape = Nothing
                'マスターサイズテキスト
                Dim sizeText As String = ""
                'ガス管サイズ
                Dim gasCommentShape As SdoTextShape = Nothing
                '液管サイズ
                Dim liquidCommentShape As SdoTextShape = Nothing
                Dim pinPoint As New SdoPoint()
                Dim pinPointL As New SdoPoint()
                '吐出管サイズ
                Dim dischargeCommentShape As SdoTextShape = Nothing
                Dim pinPointD As New SdoPoint()

                Dim branchTextPoint As SdoPoint = textPoint

                '管実長テキスト
                Dim lengthText As String = ""
                '管実長表示判定
                If _tubingSystem.OwnerCollection.Document.Properties.PipeLengthDisplayMode <> TextDisplayModes.Hide Then
                    If tube.Length > 0 Then
                        lengthText = "[" & tube.Length.ToString("0.0") & "]"
                    End If
                End If

                ' Main label content by PipeDisplayMode. Hide gives just the length. Code gives
                ' the master text, or '?' without a master, then ':' and the length when both
                ' exist, e.g. 'A:[12.5]'. Size gives labelled gas, discharge (3-way only) and
                ' liquid sizes joined by '/', or '?' without a master, with the length appended
                ' directly. In HR switching, Code and Size show only the length, because the sizes
                ' get their own labels.
                Select Case _tubingSystem.OwnerCollection.Document.Properties.PipeDisplayMode
                    Case TextDisplayModes.Hide
                        sizeText = lengthText
                    Case TextDisplayModes.Code
                        If _tubingSystem.OperationMode = OperationModeKeys.HR_Switching Then
                            '冷暖切替の場合
                            sizeText = lengthText
                        Else
                            sizeText = If(tube.Master IsNot Nothing, tube.Master.Text, "?")
                            If (sizeText.Length > 0 AndAlso lengthText.Length > 0) Then
                                sizeText &= ":"
                            End If
                            sizeText &= lengthText
                        End If
                    Case TextDisplayModes.Size
                        If _tubingSystem.OperationMode = OperationModeKeys.HR_Switching Then
                            '冷暖切替の場合
                            sizeText = lengthText
                        Else
                            If tube.Type = TubeTypes._3Way Then
                                If tube.Master IsNot Nothing Then
                                    ' Size-mode prefixes come from main window text resources 25,
                                    ' 26 and 27, for gas, discharge and liquid, each followed by
                                    ' the size.
                                    Dim gastext As String = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 25) & CStr(tube.Master.GasPipeSize)
                                    Dim disptext As String = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 26) & CStr(tube.Master.DischargePipeSize)
                                    Dim liqtext As String = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 27) & CStr(tube.Master.LiquidPipeSize)
                                    sizeText = gastext & "/" & disptext & "/" & liqtext
                                Else
                                    sizeText = "?"
                                End If
                            Else
                                If tube.Master IsNot Nothing Then
                                    Dim gastext As String = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 25) & CStr(tube.Master.GasPipeSize)
                                    Dim liqtext As String = _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 27) & CStr(tube.Master.LiquidPipeSize)
                                    sizeText = gastext & "/" & liqtext
                                Else
                                    sizeText = "?"
                                End If
                            End If
                            sizeText &= lengthText
                        End If
                End Select
                ' HR switching without a 3-way division appends three line breaks to the main
                ' label text.
                If _tubingSystem.OperationMode = OperationModeKeys.HR_Switching Then
                    If _3way = False Then
                        sizeText &= vbCrLf & vbCrLf & vbCrLf
                    End If
                End If
                'ヘッダー等で配管追加した際に管径テキストを削除
                If tube.SizeTextResetFlg Then
                    ClearPipeSizeTexts(tube, False)
                    tube.SizeTextResetFlg = False
                End If
                '3way
                If _3way Then
                    If tube.SizeText Is Nothing Then
                        Dim align As SdoShapePinTypes = SdoShapePinTypes.LeftBottom
                        ' Starting point of a new 3-way label, offset from the tube midpoint. A
                        ' horizontal main tube gets Y -3; other horizontal tubes get Y +37.5 for a
                        ' 3-way tube or +25 for a 2-way tube; all horizontal cases get X -20.
                        ' Vertical tubes within 7.5 of the paper's right edge get X -40 and Y +2;
                        ' those connected to an outdoor unit get +30 and +27.5; all others get +5
                        ' and +10.
                        If direction = LineDirectionKeys.Horizontal Then
                            If tube.IsMainTube Then
                                branchTextPoint.Y += -3
                            Else
                                branchTextPoint.Y += +10 * If(tube.Type = TubeTypes._3Way, 3.75, 2.5)
                            End If
                            branchTextPoint.X += -20
                        Else
                            If textPoint.X + 7.5 > _tubingSystem.SdoPage.PaperSize.Width Then
                                branchTextPoint.X += -40
                                branchTextPoint.Y += +2
                            Else
                                If tube.IsConnectOutdoorUnit Then
                                    branchTextPoint.X += +30
                                    branchTextPoint.Y += +27.5
                                Else
                                    branchTextPoint.X += +5
                                    branchTextPoint.Y += +10
                                End If
                            End If
                        End If

                        ' New 3-way main labels use the adopted font name, the renewal height and
                        ' colour, and a paper-colour fill.
                        commentShape = _tubingSystem.SdoPage.Shapes.AddText(branchTextPoint.X, branchTextPoint.Y, sizeText, ReservedLayerKeys.TubingPipeDiameter)
                        commentShape.PinType = align
                        commentShape.TextFontName = freezeFoneName
                        commentShape.FillColor = SpgDrawingConfig.PaperColor
                        commentShape.TextFontHeight = renewalFontHeight
                        commentShape.TextColor = rcolor
                        'テキストをCommentに登録
                        pin = _tubingSystem.Comments.Add
                        pin.Shape = commentShape
                        pin.OwnerObject = tube
                        pin.Status = CommentStatusKeys.Tube_LengthText
                        commentShape.Tag = pin
                        tube.SizeText = pin

                        'ガス管サイズ
                        pinPoint = New SdoPoint(commentShape.Pin.X, commentShape.Pin.Y - renewalFontHeight)
                        gasCommentShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, tube.textG, ReservedLayerKeys.TubingPipeDiameter)
                        gasCommentShape.PinType = SdoShapePinTypes.LeftBottom
                        gasCommentShape.Width = commentShape.Width
                        gasCommentShape.TextFontName = renewalFontName
                        gasCommentShape.TextFontHeight = renewalFontHeight
                        If tube.gazNoMach Then
                            gasCommentShape.TextColor = xColor_
                        Else
                            gasCommentShape.TextColor = rcolor
                        End If
                        ' Each sub label takes the main label's width and is move-locked; its
                        ' position is recomputed from the main label on every refresh.
                        gasCommentShape.MoveLocked = True
                        'テキストをCommentに登録
                        pinG = _tubingSystem.Comments.Add
                        pinG.Shape = gasCommentShape
                        pinG.OwnerObject = tube
                        pinG.Status = CommentStatusKeys.Tube_RenewalGaz
                        gasCommentShape.Tag = pinG
                        tube.GazSizeText = pinG

                        If tube.Type = TubeTypes._3Way Then
                            '吐出管サイズ
                            pinPointD = New SdoPoint(commentShape.Pin.X, pinPoint.Y - renewalFontHeight)
                            dischargeCommentShape = _tubingSystem.SdoPage.Shapes.AddText(pinPointD.X, pinPointD.Y, tube.textD, ReservedLayerKeys.TubingPipeDiameter)
                            dischargeCommentShape.PinType = SdoShapePinTypes.LeftBottom
                            dischargeCommentShape.Width = commentShape.Width
                            dischargeCommentShape.TextFontName = renewalFontName
                            dischargeCommentShape.TextFontHeight = renewalFontHeight
                            If tube.disNoMatch Then
                                dischargeCommentShape.TextColor = xColor_
                            Else
                                dischargeCommentShape.TextColor = rcolor
                            End If
                            dischargeCommentShape.MoveLocked = True
                            'テキストをCommentに登録
                            pinD = _tubingSystem.Comments.Add
                            pinD.Shape = dischargeCommentShape
                            pinD.OwnerObject = tube
                            pinD.Status = CommentStatusKeys.Tube_RenewalDischarge
                            dischargeCommentShape.Tag = pinD
                            tube.DischargeText = pinD
                        End If

                        If tube.Type = TubeTypes._3Way Then
                            pinPointL = New SdoPoint(commentShape.Pin.X, pinPointD.Y - renewalFontHeight)
                        Else
                            pinPointL = New SdoPoint(commentShape.Pin.X, pinPoint.Y - renewalFontHeight)
                        End If
                        liquidCommentShape = _tubingSystem.SdoPage.Shapes.AddText(pinPointL.X, pinPointL.Y, tube.textL, ReservedLayerKeys.TubingPipeDiameter)
                        liquidCommentShape.PinType = SdoShapePinTypes.LeftBottom
                        liquidCommentShape.Width = commentShape.Width
                        liquidCommentShape.TextFontName = renewalFontName
                        liquidCommentShape.TextFontHeight = renewalFontHeight
                        If tube.liqNoMach Then
                            liquidCommentShape.TextColor = xColor_
                        Else
                            liquidCommentShape.TextColor = rcolor
                        End If
                        liquidCommentShape.MoveLocked = True

                        'テキストをCommentに登録
                        pinL = _tubingSystem.Comments.Add
                        pinL.Shape = liquidCommentShape
                        pinL.OwnerObject = tube
                        pinL.Status = CommentStatusKeys.Tube_RenewalLiquid
                        liquidCommentShape.Tag = pinL
                        tube.LiquidSizeText = pinL
                    Else
                        ' An existing 3-way label is restyled and given new text but not moved.
                        ' Its gas, discharge and liquid labels are re-pinned from the main label's
                        ' current pin with the same steps as new labels, so they follow the main
                        ' label wherever it now sits.
                        tube.SizeText.Status = CommentStatusKeys.Tube_LengthText
                        commentShape = tube.SizeText.Shape
                        commentShape.TextFontName = renewalFontName
                        commentShape.TextFontHeight = renewalFontHeight
                        commentShape.TextColor = rcolor
                        commentShape.Text = sizeText
                        commentShape.FillColor = SpgDrawingConfig.PaperColor
                        commentShape.MoveLocked = False

                        'ガス管サイズ
                        pinPoint = New SdoPoint(commentShape.Pin.X, commentShape.Pin.Y - renewalFontHeight)
                        ' Each sub label is reused through its own tube reference (GazSizeText,
                        ' DischargeText or LiquidSizeText) and is created only when that reference
                        ' is empty.
                        If tube.GazSizeText Is Nothing Then
                            gasCommentShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, tube.textG, ReservedLayerKeys.TubingPipeDiameter)
                            pinG = _tubingSystem.Comments.Add
                            pinG.Shape = gasCommentShape
                            pinG.OwnerObject = tube
                            pinG.Status = CommentStatusKeys.Tube_RenewalGaz
                            gasCommentShape.Tag = pinG
                            tube.GazSizeText = pinG
                        Else
                            gasCommentShape = tube.GazSizeText.Shape
                            gasCommentShape.Pin = pinPoint
                            gasCommentShape.Text = tube.textG
                        End If
                        gasCommentShape.Width = commentShape.Width
                        gasCommentShape.TextFontName = renewalFontName
                        gasCommentShape.TextFontHeight = renewalFontHeight
                        If tube.gazNoMach Then
                            gasCommentShape.TextColor = xColor_
                        Else
                            gasCommentShape.TextColor = rcolor
                        End If
                        gasCommentShape.MoveLocked = True
                        gasCommentShape.PinType = SdoShapePinTypes.LeftBottom

                        If tube.Type = TubeTypes._3Way Then
                            '吐出管サイズ
                            pinPointD = New SdoPoint(commentShape.Pin.X, pinPoint.Y - renewalFontHeight)
                            If tube.DischargeText Is Nothing Then
                                dischargeCommentShape = _tubingSystem.SdoPage.Shapes.AddText(pinPointD.X, pinPointD.Y, tube.textD, ReservedLayerKeys.TubingPipeDiameter)
                                pinD = _tubingSystem.Comments.Add
                                pinD.Shape = dischargeCommentShape
                                pinD.OwnerObject = tube
                                pinD.Status = CommentStatusKeys.Tube_RenewalDischarge
                                dischargeCommentShape.Tag = pinD
                                tube.DischargeText = pinD
                            Else
                                dischargeCommentShape = tube.DischargeText.Shape
                                dischargeCommentShape.Pin = pinPointD
                                dischargeCommentShape.Text = tube.textD
                            End If
                            dischargeCommentShape.Width = commentShape.Width
                            dischargeCommentShape.TextFontName = renewalFontName
                            dischargeCommentShape.TextFontHeight = renewalFontHeight
                            If tube.disNoMatch Then
                                dischargeCommentShape.TextColor = xColor_
                            Else
                                dischargeCommentShape.TextColor = rcolor
                            End If
                            dischargeCommentShape.MoveLocked = True
                            dischargeCommentShape.PinType = SdoShapePinTypes.LeftBottom
                        End If

                        If tube.Type = TubeTypes._3Way Then
                            pinPointL = New SdoPoint(commentShape.Pin.X, pinPointD.Y - renewalFontHeight)
                        Else
                            pinPointL = New SdoPoint(commentShape.Pin.X, pinPoint.Y - renewalFontHeight)
                        End If
                        '液管サイズ
                        If tube.LiquidSizeText Is Nothing Then
                            liquidCommentShape = _tubingSystem.SdoPage.Shapes.AddText(pinPointL.X, pinPointL.Y, tube.textL, ReservedLayerKeys.TubingPipeDiameter)
                            pinL = _tubingSystem.Comments.Add
                            pinL.Shape = liquidCommentShape
                            pinL.OwnerObject = tube
                            pinL.Status = CommentStatusKeys.Tube_RenewalLiquid
                            liquidCommentShape.Tag = pinL
                            tube.LiquidSizeText = pinL
                        Else
                            liquidCommentShape = tube.LiquidSizeText.Shape
                            liquidCommentShape.Pin = pinPointL
                            liquidCommentShape.Text = tube.textL
                        End If
                        liquidCommentShape.Width = commentShape.Width
                        liquidCommentShape.TextFontName = renewalFontName
                        liquidCommentShape.TextFontHeight = renewalFontHeight
                        If tube.liqNoMach Then
                            liquidCommentShape.TextColor = xColor_
                        Else
                            liquidCommentShape.TextColor = rcolor
                        End If
                        liquidCommentShape.MoveLocked = True
                        liquidCommentShape.PinType = SdoShapePinTypes.LeftBottom
                    End If

                    '2way
                Else
                    Dim checkWideUnilayer As Boolean = False
                    Dim checkLeaveHeaderUnderFlow As Boolean = False
                    If tube.SizeText Is Nothing Then
                        ' A new 2-way label starts at the tube midpoint with the adopted font. Its
                        ' height is the renewal height in HR switching and the adopted
                        ' single-label height otherwise.
                        commentShape = _tubingSystem.SdoPage.Shapes.AddText(textPoint.X, textPoint.Y, sizeText, ReservedLayerKeys.TubingPipeDiameter)
                        commentShape.TextFontName = freezeFoneName
                        commentShape.FillColor = SpgDrawingConfig.PaperColor
                        commentShape.TextFontHeight = If(_tubingSystem.OperationMode = OperationModeKeys.HR_Switching, renewalFontHeight, freezeFontSize)
                        commentShape.TextColor = rcolor
                        If checkWideUnilayer Then
                            Dim indoorUnit As DocumentObjects.IndoorUnit = DirectCast(tube.OutItems(0), DocumentObjects.IndoorUnit)
                            If indoorUnit.Shape.FunctionPoints.Count = 2 Then
                                Dim checkpinPoint As Boolean = False
                                Dim unitMasterArgPoint1 As SdoPoint = indoorUnit.Shape.FunctionPoints(0).Location
                                Dim unitMasterArgPoint2 As SdoPoint = indoorUnit.Shape.FunctionPoints(1).Location
                                Dim samePoint As New SdoPoint(0, 0)
                                If tube.Shape.Vertexes.Contains(unitMasterArgPoint1, True) Then
                                    'unitpoint1
                                    samePoint = unitMasterArgPoint1
                                    checkpinPoint = (unitMasterArgPoint1.X < unitMasterArgPoint2.X)
                                ElseIf tube.Shape.Vertexes.Contains(unitMasterArgPoint2, True) Then
                                    'unitpoint2
                                    samePoint = unitMasterArgPoint2
                                    checkpinPoint = (unitMasterArgPoint1.X > unitMasterArgPoint2.X)
                                End If
                                Dim tubePinPoint As SdoPoint = tube.Shape.Vertexes.Item(1)
                                If tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 1).Identical(samePoint) Then
                                    tubePinPoint = tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 2)
                                End If
                                If checkpinPoint = True Then
                                    'unitpoint1
                                    tubePinPoint.X -= 5
                                    commentShape.Pin = tubePinPoint
                                    commentShape.PinType = SdoShapePinTypes.RightTop
                                    commentShape.TextHAligin = SdoTextHAlignTypes.右揃え

                                Else
                                    'unitpoint2
                                    tubePinPoint.X += 5
                                    commentShape.Pin = tubePinPoint
                                    commentShape.PinType = SdoShapePinTypes.LeftTop
                                    commentShape.TextHAligin = SdoTextHAlignTypes.左揃え
                                End If
                            End If
                        ElseIf direction = LineDirectionKeys.Horizontal Then

                            ' Horizontal tubes: the main tube's label hangs from a point 3 below
                            ' the midpoint in Y with a top anchor, and other labels sit 3 above
                            ' with a bottom anchor. In HR switching, non-main labels also move 14
                            ' to the left.
                            If tube.IsMainTube Then
                                commentShape.Pin = New SdoPoint(textPoint.X, textPoint.Y - 3)
                                commentShape.PinType = SdoShapePinTypes.CenterTop
                            Else

                                If _tubingSystem.OperationMode = OperationModeKeys.HR_Switching Then
                                    textPoint.X += 14 * -1
                                End If
                                commentShape.Pin = New SdoPoint(textPoint.X, textPoint.Y + 3)
                                commentShape.PinType = SdoShapePinTypes.CenterBottom
                            End If
                        Else
                            ' Vertical tubes near the right paper edge (midpoint X plus 7.5 beyond
                            ' the width) put the label on the left, at X minus its width minus
                            ' 7.5; a midpoint of 400 and a width of 30 gives 362.5. Otherwise the
                            ' label sits 5 to the right. HR switching adds 2 or 8 in Y
                            ' respectively.
                            If textPoint.X + 7.5 > _tubingSystem.SdoPage.PaperSize.Width Then
                                If _tubingSystem.OperationMode = OperationModeKeys.HR_Switching Then
                                    textPoint.Y += 2
                                End If
                                commentShape.Pin = New SdoPoint(textPoint.X - commentShape.Width - 7.5, textPoint.Y)
                            Else
                                If _tubingSystem.OperationMode = OperationModeKeys.HR_Switching Then
                                    textPoint.Y += 8
                                    If checkLeaveHeaderUnderFlow Then
                                        textPoint.Y += -7
                                    End If
                                End If
                                commentShape.Pin = New SdoPoint(textPoint.X + 5, textPoint.Y)
                            End If
                            commentShape.PinType = SdoShapePinTypes.LeftMiddle

                        End If


                        ' A label on a tube whose first outlet item is an indoor unit is shifted
                        ' in Y by the debug text height.
                        If tube.OutItems.Count > 0 Then
                            '室内機に接続された場合、管サイズをその上側に配置するため、Ｙ方向を調整
                            If TypeOf tube.OutItems(0) Is DocumentObjects.IndoorUnit Then
                                commentShape.Pin = New SdoPoint(commentShape.Pin.X, commentShape.Pin.Y + _root.RootRunArgs.DebugTextBaseHeight)
                            End If
                        End If
                        pin = _tubingSystem.Comments.Add
                        pin.Shape = commentShape
                        pin.OwnerObject = tube
                        pin.Status = CommentStatusKeys.Tube_LengthText
                        commentShape.Tag = pin
                        tube.SizeText = pin


                        ' HR labels switch centred anchors to their left variants and other labels
                        ' switch left anchors to centred. The sub-label anchor mapping below
                        ' handles only left and right anchors, not centred ones.
                        If _tubingSystem.OperationMode = OperationModeKeys.HR_Switching Then
                            If commentShape.PinType = SdoShapePinTypes.CenterTop Then commentShape.PinType = SdoShapePinTypes.LeftTop
                            If commentShape.PinType = SdoShapePinTypes.CenterBottom Then commentShape.PinType = SdoShapePinTypes.LeftBottom
                        ElseIf checkWideUnilayer = False Then
                            If commentShape.PinType = SdoShapePinTypes.LeftTop Then commentShape.PinType = SdoShapePinTypes.CenterTop
                            If commentShape.PinType = SdoShapePinTypes.LeftBottom Then commentShape.PinType = SdoShapePinTypes.CenterBottom
                        End If

                        ' New HR 2-way sub labels: gas at the main pin plus h in Y, liquid at the
                        ' main pin itself. Their anchors mirror the main label's, with LeftMiddle
                        ' mapped to LeftBottom and RightTop also right-aligning the text.
                        If _tubingSystem.OperationMode = OperationModeKeys.HR_Switching Then

                            'ガス管サイズ
                            pinPoint = New SdoPoint(commentShape.Pin.X, commentShape.Pin.Y + renewalFontHeight)
                            gasCommentShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, tube.textG, ReservedLayerKeys.TubingPipeDiameter)
                            Select Case commentShape.PinType
                                Case SdoShapePinTypes.LeftTop
                                    gasCommentShape.PinType = SdoShapePinTypes.LeftTop
                                Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                                    gasCommentShape.PinType = SdoShapePinTypes.LeftBottom
                                Case SdoShapePinTypes.RightTop
                                    gasCommentShape.PinType = SdoShapePinTypes.RightTop
                                    gasCommentShape.TextHAligin = SdoTextHAlignTypes.右揃え
                            End Select
                            gasCommentShape.Width = commentShape.Width
                            gasCommentShape.TextFontName = renewalFontName
                            gasCommentShape.TextFontHeight = renewalFontHeight
                            If tube.gazNoMach Then
                                gasCommentShape.TextColor = xColor_
                            Else
                                gasCommentShape.TextColor = rcolor
                            End If
                            gasCommentShape.MoveLocked = True

                            'テキストをCommentに登録
                            pinG = _tubingSystem.Comments.Add
                            pinG.Shape = gasCommentShape
                            pinG.OwnerObject = tube
                            pinG.Status = CommentStatusKeys.Tube_RenewalGaz
                            gasCommentShape.Tag = pinG
                            tube.GazSizeText = pinG

                            '液管サイズ
                            pinPointL = New SdoPoint(commentShape.Pin.X, commentShape.Pin.Y)
                            liquidCommentShape = _tubingSystem.SdoPage.Shapes.AddText(pinPointL.X, pinPointL.Y, tube.textL, ReservedLayerKeys.TubingPipeDiameter)
                            Select Case commentShape.PinType
                                Case SdoShapePinTypes.LeftTop
                                    liquidCommentShape.PinType = SdoShapePinTypes.LeftTop
                                Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                                    liquidCommentShape.PinType = SdoShapePinTypes.LeftBottom
                                Case SdoShapePinTypes.RightTop
                                    liquidCommentShape.PinType = SdoShapePinTypes.RightTop
                                    liquidCommentShape.TextHAligin = SdoTextHAlignTypes.右揃え
                            End Select
                            liquidCommentShape.Width = commentShape.Width
                            liquidCommentShape.TextFontName = renewalFontName
                            liquidCommentShape.TextFontHeight = renewalFontHeight
                            If tube.liqNoMach Then
                                liquidCommentShape.TextColor = xColor_
                            Else
                                liquidCommentShape.TextColor = rcolor
                            End If
                            liquidCommentShape.MoveLocked = True
                            'テキストをCommentに登録
                            pinL = _tubingSystem.Comments.Add
                            pinL.Shape = liquidCommentShape
                            pinL.OwnerObject = tube
                            pinL.Status = CommentStatusKeys.Tube_RenewalLiquid
                            liquidCommentShape.Tag = pinL
                            tube.LiquidSizeText = pinL
                        End If

                    Else
                        ' An existing 2-way label gets its text and style updated in place. Its
                        ' fill becomes transparent for a zero-length tube and the paper colour
                        ' otherwise. Outside HR switching, its anchor is moved back to a centred
                        ' variant and ClearPipeSizeTexts is called with True.
                        tube.SizeText.Status = CommentStatusKeys.Tube_LengthText
                        commentShape = tube.SizeText.Shape
                        commentShape.TextFontName = If(_tubingSystem.OperationMode = OperationModeKeys.HR_Switching, renewalFontName, freezeFoneName)
                        commentShape.TextFontHeight = If(_tubingSystem.OperationMode = OperationModeKeys.HR_Switching, renewalFontHeight, freezeFontSize)
                        commentShape.TextColor = rcolor
                        commentShape.Text = sizeText

                        If tube.Length = 0 Then
                            commentShape.FillColor = Color.Transparent
                        Else
                            commentShape.FillColor = SpgDrawingConfig.PaperColor
                        End If
                        If _tubingSystem.OperationMode = OperationModeKeys.HR_Switching Then
                            If commentShape.PinType = SdoShapePinTypes.CenterTop Then commentShape.PinType = SdoShapePinTypes.LeftTop
                            If commentShape.PinType = SdoShapePinTypes.CenterBottom Then commentShape.PinType = SdoShapePinTypes.LeftBottom
                        ElseIf checkWideUnilayer = False Then
                            If commentShape.PinType = SdoShapePinTypes.LeftTop Then commentShape.PinType = SdoShapePinTypes.CenterTop
                            If commentShape.PinType = SdoShapePinTypes.LeftBottom Then commentShape.PinType = SdoShapePinTypes.CenterBottom
                            ClearPipeSizeTexts(tube, True)
                        End If


                        If _tubingSystem.OperationMode = OperationModeKeys.HR_Switching Then
                            'ガス管サイズ
                            If checkWideUnilayer Then
                                pinPoint = New SdoPoint(commentShape.Pin.X, commentShape.Pin.Y - renewalFontHeight)
                            ElseIf direction = LineDirectionKeys.Horizontal AndAlso Not tube.IsMainTube Then
                                pinPoint = New SdoPoint(commentShape.Pin.X, commentShape.Pin.Y + renewalFontHeight)
                            Else
                                Dim gasPinY As Double = commentShape.Pin.Y - renewalFontHeight
                                Select Case commentShape.PinType
                                    Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.RightTop
                                        gasPinY = commentShape.Pin.Y - renewalFontHeight
                                    Case SdoShapePinTypes.LeftMiddle
                                        gasPinY = commentShape.Pin.Y - renewalFontHeight / 2
                                    Case SdoShapePinTypes.LeftBottom
                                        gasPinY = commentShape.Pin.Y + renewalFontHeight
                                End Select
                                pinPoint = New SdoPoint(commentShape.Pin.X, gasPinY)
                            End If
                            If tube.GazSizeText Is Nothing Then
                                gasCommentShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, tube.textG, ReservedLayerKeys.TubingPipeDiameter)
                                pinG = _tubingSystem.Comments.Add
                                pinG.Shape = gasCommentShape
                                pinG.OwnerObject = tube
                                pinG.Status = CommentStatusKeys.Tube_RenewalGaz
                                gasCommentShape.Tag = pinG
                                tube.GazSizeText = pinG
                            Else
                                gasCommentShape = tube.GazSizeText.Shape
                                gasCommentShape.Pin = pinPoint
                                gasCommentShape.Text = tube.textG
                            End If
                            gasCommentShape.Width = commentShape.Width
                            gasCommentShape.TextFontName = renewalFontName
                            gasCommentShape.TextFontHeight = renewalFontHeight
                            If tube.gazNoMach Then
                                gasCommentShape.TextColor = xColor_
                            Else
                                gasCommentShape.TextColor = rcolor
                            End If
                            gasCommentShape.MoveLocked = True
                            Select Case commentShape.PinType
                                Case SdoShapePinTypes.LeftTop
                                    gasCommentShape.PinType = SdoShapePinTypes.LeftTop
                                Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                                    gasCommentShape.PinType = SdoShapePinTypes.LeftBottom
                                Case SdoShapePinTypes.RightTop
                                    gasCommentShape.PinType = SdoShapePinTypes.RightTop
                            End Select

                            '液管サイズ
                            If checkWideUnilayer Then
                                pinPointL = New SdoPoint(commentShape.Pin.X, commentShape.Pin.Y - renewalFontHeight * 2)
                            ElseIf direction = LineDirectionKeys.Horizontal AndAlso Not tube.IsMainTube Then
                                pinPointL = New SdoPoint(commentShape.Pin.X, commentShape.Pin.Y)
                            Else
                                pinPointL = New SdoPoint(pinPoint.X, pinPoint.Y - renewalFontHeight)
                            End If
                            If tube.LiquidSizeText Is Nothing Then
                                liquidCommentShape = _tubingSystem.SdoPage.Shapes.AddText(pinPointL.X, pinPointL.Y, tube.textL, ReservedLayerKeys.TubingPipeDiameter)
                                pinL = _tubingSystem.Comments.Add
                                pinL.Shape = liquidCommentShape
                                pinL.OwnerObject = tube
                                pinL.Status = CommentStatusKeys.Tube_RenewalLiquid
                                liquidCommentShape.Tag = pinL
                                tube.LiquidSizeText = pinL
                            Else
                                liquidCommentShape = tube.LiquidSizeText.Shape
                                liquidCommentShape.Pin = pinPointL
                                liquidCommentShape.Text = tube.textL
                            End If
                            liquidCommentShape.Width = commentShape.Width
                            liquidCommentShape.TextFontName = renewalFontName
                            liquidCommentShape.TextFontHeight = renewalFontHeight
                            If tube.liqNoMach Then
                                liquidCommentShape.TextColor = xColor_
                            Else
                                liquidCommentShape.TextColor = rcolor
                            End If
                            liquidCommentShape.MoveLocked = True
                            Select Case commentShape.PinType
                                Case SdoShapePinTypes.LeftTop
                                    liquidCommentShape.PinType = SdoShapePinTypes.LeftTop
                                Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom
                                    liquidCommentShape.PinType = SdoShapePinTypes.LeftBottom
                                Case SdoShapePinTypes.RightTop
                                    liquidCommentShape.PinType = SdoShapePinTypes.RightTop
                            End Select
                        End If

                    End If

                End If
                ' In HR switching the gas and liquid shapes were assigned on every path above, so
                ' they are set here. Their fill, and the discharge label's in 3-way, is made
                ' transparent.
                If _tubingSystem.OperationMode = OperationModeKeys.HR_Switching Then
                    gasCommentShape.FillColor = Color.Transparent
                    liquidCommentShape.FillColor = Color.Transparent
                    gasCommentShape.Refresh()
                    liquidCommentShape.Refresh()
                    If (_3way AndAlso dischargeCommentShape IsNot Nothing) Then
                        dischargeCommentShape.FillColor = Color.Transparent
                        dischargeCommentShape.Refresh()
                    End If
                End If

                ' The main label is refreshed last, after all of its sub labels have been
                ' positioned relative to it.
                commentShape.Refresh()

                ' The RAP valve label uses the shape stored by GenerateTubingAccessories, so it
                ' appears only for tubes that have that symbol and a RAPValveMaster. A master with
                ' Count above 1 and a non-zero ReferKey1 is shown through the referenced original
                ' valve with 'x2'.
                If tube.RAPValveShape IsNot Nothing AndAlso tube.RAPValveMaster IsNot Nothing Then
                    If tube.RAPValveMaster.Count > 1 And tube.RAPValveMaster.ReferKey1 <> 0 Then
                        'RAPバルブの場合、当該単体の品番でなくオリジナル品番を採用する
                        Dim orgvalve As FixedDataObjects.FixedRAPValve = FixedDatas.RAPValves(tube.RAPValveMaster.ReferKey1)
                        '<Index>x2
                        sizeText = "<" & (orgvalve.IndexOf + 1).ToString & ">x2"
                    Else
                        '<Index>
                        sizeText = "<" & (tube.RAPValveMaster.IndexOf + 1).ToString & ">"
                    End If

                    'X方向の位置調整
                    textPoint = New SdoPoint(tube.RAPValveShape.Pin.X, tube.RAPValveShape.Pin.Y)
                    ' When the tube runs vertically at the valve, the label goes 5 left and 2 up
                    ' in Y; otherwise it goes 25 right and -15 in Y. In both cases it is anchored
                    ' at its right middle.
                    If _tubingSystem.IsTubeOnPointDirectionVertical(tube, tube.RAPValveShape.Pin) Then
                        textPoint.X -= 5
                        textPoint.Y += 2
                    Else
                        textPoint.X += 25
                        textPoint.Y -= 15
                    End If

                    ' RAP valve labels are recreated each call on the free-lift layer, in dark
                    ' green at the debug text height.
                    commentShape = _tubingSystem.SdoPage.Shapes.AddText(textPoint.X, textPoint.Y, sizeText, ReservedLayerKeys.TubingAccessoriesFreeLift)
                    commentShape.PinType = SdoShapePinTypes.RightMiddle
                    commentShape.TextFontName = _root.RootRunArgs.InformationFontName
                    commentShape.TextFontHeight = CShort(_root.RootRunArgs.DebugTextBaseHeight)
                    commentShape.TextColor = Color.DarkGreen
                    commentShape.Refresh()
                End If

            End If
        Next
#End Region

        ' In overseas application mode with the pipe-diameter-check group, the main window's pipe
        ' diameter judgement count is refreshed from TubingSizeErrorCount, then AddOilsRefresh and
        ' AddFreezeGazRefresh are called.
        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            If _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                If _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.VRF_PipeDiameterCheck Then
                    _root.MainWindow.PipseDiamJudgeCountRefresh(_tubingSystem.TubingSizeErrorCount)
                    _root.MainWindow.AddOilsRefresh()
                    _root.MainWindow.AddFreezeGazRefresh()

                End If
            End If
        End If

        ' Controller adaptors are labelled like indoor units: the index in parentheses and the
        ' master text on two lines, at the indoor model name offset, through Adaptor_ModelNumber
        ' comments. Unlike unit texts, no prefix is stripped.
        Dim unitNameOffset As SdoPoint = _root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_ModelName)

        For Each controllerAdaptor As DocumentObjects.ControllerAdaptor In _tubingSystem.ControllerAdaptors
            If controllerAdaptor.Shape IsNot Nothing AndAlso controllerAdaptor.Master IsNot Nothing Then
                Dim pinPoint As New SdoPoint(controllerAdaptor.Shape.Pin.X, controllerAdaptor.Shape.Pin.Y)
                Dim unitTitleComment As Comment = Nothing
                For Each cmt As Comment In _tubingSystem.Comments
                    Select Case cmt.Status
                        Case CommentStatusKeys.Adaptor_ModelNumber
                            If cmt.OwnerObject Is controllerAdaptor Then
                                unitTitleComment = cmt
                            End If
                            ' The Exit For sits inside the matching case, so the scan stops at the
                            ' first comment owned by this adaptor.
                            If unitTitleComment IsNot Nothing Then
                                Exit For
                            End If
                    End Select
                Next
                'Comment生成もしくは再利用
                Dim text As String = "("
                text &= (controllerAdaptor.IndexOf + 1).ToString & ")"
                text &= vbCrLf
                text &= controllerAdaptor.Master.Text

                Dim addShape As SdoTextShape = Nothing
                If unitTitleComment Is Nothing Then

                    pinPoint.X += unitNameOffset.X
                    pinPoint.Y += unitNameOffset.Y

                    addShape = _tubingSystem.SdoPage.Shapes.AddText(pinPoint.X, pinPoint.Y, text, ReservedLayerKeys.GeneralIndoorTextUniet)
                    addShape.PinType = SdoShapePinTypes.LeftBottom
                    addShape.TextFontName = _root.RootRunArgs.InformationFontName
                    addShape.TextFontHeight = CShort(_root.RootRunArgs.NormalTextBaseHeight)

                    unitTitleComment = _tubingSystem.Comments.Add
                    unitTitleComment.Shape = addShape
                    unitTitleComment.Status = CommentStatusKeys.Adaptor_ModelNumber
                    unitTitleComment.OwnerObject = controllerAdaptor

                    addShape.Tag = unitTitleComment

                Else
                    addShape = unitTitleComment.Shape
                    addShape.Text = text
                End If

                addShape.Refresh()
            End If
        Next

        Dim unitTitleTextShapeRemove As Boolean = False
        Dim unitTitleTextShapeInt As Integer = 0
        ' Removes comments whose owner has left its collection. Outdoor, indoor, ice storage,
        ' adaptor and branch comments are checked against their collection by Key, and both the
        ' shape and the comment are removed. The index advances only when nothing was removed,
        ' because Remove shifts later items down: with [A, B, C] and B stale at index 1, C moves
        ' to index 1 and is checked next.
        While unitTitleTextShapeInt <= _tubingSystem.Comments.Count - 1
            unitTitleTextShapeRemove = False
            Dim cmt As Comment = _tubingSystem.Comments.ItemAt(unitTitleTextShapeInt)
            If cmt.OwnerObject IsNot Nothing Then
                Select Case cmt.Status
                    Case CommentStatusKeys.OU_DrawingNo, CommentStatusKeys.OU_Comment, CommentStatusKeys.OU_ModelNumber
                        ' DirectCast expects the owner of an outdoor status comment to be an
                        ' OutdoorUnit; membership is checked through that unit's Key.
                        If _tubingSystem.OutdoorUnits.Contains(DirectCast(cmt.OwnerObject, DocumentObjects.OutdoorUnit).Key) = False Then
                            _tubingSystem.SdoPage.Shapes.Remove(cmt.Shape, True)
                            _tubingSystem.Comments.Remove(cmt)
                            unitTitleTextShapeRemove = True
                        End If
                    Case CommentStatusKeys.IU_DrawingNo, CommentStatusKeys.IU_Comment, CommentStatusKeys.IU_RoomName, CommentStatusKeys.IU_ModelNumber
                        If _tubingSystem.IndoorUnits.Contains(DirectCast(cmt.OwnerObject, DocumentObjects.IndoorUnit).Key) = False Then
                            _tubingSystem.SdoPage.Shapes.Remove(cmt.Shape, True)
                            _tubingSystem.Comments.Remove(cmt)
                            unitTitleTextShapeRemove = True
                        End If
                    Case CommentStatusKeys.SU_ModelNumber
                        If _tubingSystem.IceThermalStorageUnits.Contains(DirectCast(cmt.OwnerObject, DocumentObjects.IceThermalStorageUnit).Key) = False Then
                            _tubingSystem.SdoPage.Shapes.Remove(cmt.Shape, True)
                            _tubingSystem.Comments.Remove(cmt)
                            unitTitleTextShapeRemove = True
                        End If
                    Case CommentStatusKeys.Adaptor_ModelNumber
                        If _tubingSystem.ControllerAdaptors.Contains(DirectCast(cmt.OwnerObject, DocumentObjects.ControllerAdaptor).Key) = False Then
                            _tubingSystem.SdoPage.Shapes.Remove(cmt.Shape, True)
                            _tubingSystem.Comments.Remove(cmt)
                            unitTitleTextShapeRemove = True
                        End If
                    Case CommentStatusKeys.Br_Information
                        If _tubingSystem.Branches.Contains(DirectCast(cmt.OwnerObject, DocumentObjects.Branch).Key) = False Then
                            _tubingSystem.SdoPage.Shapes.Remove(cmt.Shape, True)
                            _tubingSystem.Comments.Remove(cmt)
                            unitTitleTextShapeRemove = True
                        End If
                End Select
            End If
            If unitTitleTextShapeRemove = False Then
                unitTitleTextShapeInt += 1
            End If
        End While

        ' A For Each over Shapes cannot continue after Remove, so each removal exits the loop and
        ' the scan restarts until a full pass removes nothing. Only text shapes on the pipe
        ' diameter and branch label layers are removed, and only when their Comment tag has no
        ' owner.
        Do
            unitTitleTextShapeRemove = False
            For Each sdoShapeItem As SdoShape In _tubingSystem.SdoPage.Shapes
                'テキストシェイプか？
                If sdoShapeItem.ShapeType = SdoShapeTypes.テキスト Then
                    '所属レイヤーは？
                    If sdoShapeItem.LayerKey = ReservedLayerKeys.TubingPipeDiameter OrElse sdoShapeItem.LayerKey = ReservedLayerKeys.TubingSystemBranchMicroSwitch Then
                        'コメントが設定されていて、そのコメントに所属オブジェクトがない。つまり、所属オブジェクトが消されている
                        If TypeOf sdoShapeItem.Tag Is Comment AndAlso DirectCast(sdoShapeItem.Tag, Comment).OwnerObject Is Nothing Then
                            _tubingSystem.SdoPage.Shapes.Remove(sdoShapeItem, True)
                            unitTitleTextShapeRemove = True
                            Exit For
                        End If
                    End If
                End If
            Next
        Loop While unitTitleTextShapeRemove

    End Sub
#End Region

End Class

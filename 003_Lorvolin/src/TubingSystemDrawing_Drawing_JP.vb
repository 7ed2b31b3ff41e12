' Assigns size data to the pieces of a tubing system drawing and redraws its accessory,
' connection-point and power-wiring decorations. RefreshModelNumbers sizes the main tube first and
' then the other tubes, capping some of them against the main tube. After that it sizes the
' valves, headers, triple branches, reducers and branches, taking each branch capacity from the
' outdoor or indoor units connected to it. GenerateTubingAccessories runs the base step, sets the
' cleanless piping kit flags, and then places accessory images in a row at each tube's midpoint.
' RefreshUnitFunctionPoints rebuilds the connect points of the unit shapes for the current input
' mode. RefreshPowerSupplyWiringDecoration rebuilds slashes, switch elbows, letters and pull boxes
' on the Dimension layer.
Imports PPGDS.Kernel.PPGDSGeneral
Imports PpgGlobalModule
Imports PPGDS.Kernel
Imports Belnedex.DrawingObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.DocumentObjects

''' <summary>
''' Keeps no state of its own; every override works on the _tubingSystem and _root fields it
''' inherits.
''' </summary>
Public Class TubingSystemDrawing_Drawing_JP
  Inherits TubingSystemDrawing_Drawing

  Sub New(ts As TubingSystem)
    ' Hands the tubing system to the base class, which holds it as _tubingSystem for the overrides
    ' below.
    MyBase.New(ts)

  End Sub

  ''' <summary>
  ''' Does nothing when the system has no outdoor units, because all sizing sits inside that check.
  ''' </summary>
  Public Overrides Sub RefreshModelNumbers()
    Dim sdow As PPGDSSdoWrapper = Me._root.MainWindow.SdoWrapper
    Dim spacs As New SdoPointAndCountArray

    'Tubes.
    Dim mainTotalCapacity As Double = 0

    If Me._tubingSystem.OutdoorUnits.Count <> 0 Then
      For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
        mainTotalCapacity = mainTotalCapacity + Convert.ToDouble(ou.GetCapacity(CoolHeatKeys.冷房))
      Next

      If Not Me._tubingSystem.MainTube Is Nothing Then
        Dim mainTube As Tube = Me._tubingSystem.Tubes(Me._tubingSystem.MainTube.Key)
        ' The main tube is sized before any other tube, because later tubes are compared with and
        ' copied from its BaseMaster.
        Me._tubingSystem.Drawing.SetTubeSize(mainTube)

        '管径が異なる場合
        If Me._tubingSystem.MainTubes.Count > 1 Then
          For Each t As Tube In Me._tubingSystem.MainTubes
            If t Is Me._tubingSystem.MainTube Then Continue For
            ' Every other segment of the main tube takes the sized segment's BaseMaster, so all
            ' main segments share one size.
            t.BaseMaster = Me._tubingSystem.MainTube.BaseMaster
          Next
        End If
      End If

      'シリーズ
      For Each tb As Tube In Me._tubingSystem.Tubes
        ' Tubes fed by a reducer are skipped here; they copy their inlet tube's size in the
        ' reducer pass further down.
        If tb.InItems.Count > 0 AndAlso TypeOf tb.InItems(0) Is Reducer Then
          Continue For
        End If

        ' Main tubes were already sized above and are not sized again here.
        If Not Me._tubingSystem.MainTubes.Contains(tb) Then
          Me._tubingSystem.Drawing.SetTubeSize(tb)
        End If

        ' Defaults to true; only heat-pump systems with a division can clear it. The P233 group
        ' and any group not listed set it to false, and the other listed groups keep it true.
        Dim needConvert As Boolean = True
        '圧力センサレス機器の場合、管径サイズを90/70から25/20に変換するための条件
        '25/20のマスタデータと90/70のマスタデータが上位・下位を含めて全く同じ（途中で変更されていない）
        '25/20の流量から（圧力センサレスのため）85%に制限されるのが予想されるのに、ネットユニットからのアウトプットが90%制限の時変換する
        If Me._tubingSystem.OperationMode = OperationModeKeys.HeatPump AndAlso Not Me._tubingSystem.OutdoorUnitDivision Is Nothing Then
          Select Case Me._tubingSystem.OutdoorUnitDivision.GroupKey
            Case OutdoorUnitGroupKeys.PACS3KAMSTP1_P105
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACS3KAMSTP1_P140
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACS3KAMSTP1_P160
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACSTP1_P105
              'ネットからの90%流量は70%流量（84%）とほぼ等価なので変換する
            Case OutdoorUnitGroupKeys.PACSTP1_P140
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACSTP1_P160
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACSTP1_P233
              'ネットからの90%流量は70%流量（84%）と比べ結構大きいので変換しない
              needConvert = False
            Case OutdoorUnitGroupKeys.PACSTP1_P187
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACSTP1_P280
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACSTP1_P335
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACSTP1_P420
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACSTP1_P430
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACSTP1_P510
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACSTP1_P630
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACSTP1_P740
              ' Do nothing
            Case OutdoorUnitGroupKeys.PACSTP1_P860
              ' Do nothing
            Case Else
              needConvert = False
          End Select
        End If

        ' Applies only to tubes not joined to an outdoor unit, and only when both this tube and
        ' the main tube have a master. The cap replaces the whole BaseMaster rather than a single
        ' pipe size.
        If needConvert = True AndAlso tb.IsConnectOutdoorUnit = False AndAlso Not tb.Master Is Nothing AndAlso Not Me._tubingSystem.MainTube Is Nothing AndAlso Not Me._tubingSystem.MainTube.Master Is Nothing Then
          If tb.Type = TubeTypes._2Way Then
            ' If either the gas size or the liquid size is above the main tube's, the tube takes
            ' the main tube's BaseMaster; for example, a gas size of 28.58 against a main gas size
            ' of 25.4 triggers the copy.
            If tb.BaseMaster.GasPipeSize > Me._tubingSystem.MainTube.BaseMaster.GasPipeSize Or tb.BaseMaster.LiquidPipeSize > Me._tubingSystem.MainTube.BaseMaster.LiquidPipeSize Then
              tb.BaseMaster = Me._tubingSystem.MainTube.BaseMaster
            End If
          ElseIf tb.Type = TubeTypes._3Way Then
            ' Three-way tubes also compare the discharge size, so a larger value in any of the
            ' three pipe sizes triggers the copy.
            If tb.BaseMaster.GasPipeSize > Me._tubingSystem.MainTube.BaseMaster.GasPipeSize Or tb.BaseMaster.LiquidPipeSize > Me._tubingSystem.MainTube.BaseMaster.LiquidPipeSize Or tb.BaseMaster.DischargePipeSize > Me._tubingSystem.MainTube.BaseMaster.DischargePipeSize Then
              tb.BaseMaster = Me._tubingSystem.MainTube.BaseMaster
            End If
          End If
        End If

        'ボールバルブ
        If tb.BallValveConnected Then
          ' Valve masters are looked up only after the tube size is final, so they match the size
          ' just set.
          tb.BallValveMaster = Me._tubingSystem.FindBallValveMaster(tb)
        End If

        'RAPバルブ
        If tb.RAPValveConnected Then
          tb.RAPValveMaster = Me._tubingSystem.FindRAPValveMaster(tb)
        End If

        'EEEバルブ
        If tb.EEEValveConnected Then
          tb.EEEValveMaster = Me._tubingSystem.FindEEEValveMaster(tb)
        End If
      Next

      ' Applies only to the PACS4CCOOL group with exactly four indoor units.
      If Not Me._tubingSystem.OutdoorUnitDivision Is Nothing AndAlso Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PACS4CCOOL AndAlso Me._tubingSystem.IndoorUnits.Count = 4 Then

        'P850形の氷蓄熱槽
        Dim iceTube As FixedTube = Nothing
        ' Takes the master of the first tube that leaves an ice thermal storage unit as its first
        ' output; the loop stops at the first match.
        For Each isu As IceThermalStorageUnit In Me._tubingSystem.IceThermalStorageUnits
          If isu.OutItems.Count > 0 Then
            If GetObjectType(isu.OutItems(0)) = ObjectTypeKeys.配管 Then
              iceTube = DirectCast(isu.OutItems(0), Tube).Master
              Exit For
            End If
          End If
        Next

        'P850であれば、サービスバルブのあとをガス管のみで接続する
        If Not iceTube Is Nothing Then
          For Each tube2 As Tube In Me._tubingSystem.Tubes
            ' Only tubes that run directly from a service valve to a service valve are changed.
            If tube2.InItems.Count > 0 AndAlso GetObjectType(tube2.InItems(0)) = ObjectTypeKeys.ServiceValve AndAlso tube2.OutItems.Count > 0 AndAlso GetObjectType(tube2.OutItems(0)) = ObjectTypeKeys.ServiceValve Then
              ' The size is looked up from the ice tube's gas and liquid sizes, with 0 as the
              ' third argument.
              tube2.BaseMaster = FixedDatas.Tubes.Find(iceTube.GasPipeSize, iceTube.LiquidPipeSize, 0)
            End If
          Next
        End If
      End If

      ' Runs after the main tube loop, so each reducer's inlet tube already has its final size
      ' when the outlet tube copies it.
      If Me._tubingSystem.Reducers.Count > 0 Then
        For Each tb As Tube In Me._tubingSystem.Tubes
          If Not tb Is Nothing AndAlso tb.InItems.Count > 0 AndAlso TypeOf tb.InItems(0) Is Reducer Then
            Dim rd As Reducer = DirectCast(tb.InItems(0), Reducer)
            ' If the reducer has no tube at its input, the outlet tube keeps whatever BaseMaster
            ' it had.
            If rd.InItems.Count > 0 AndAlso TypeOf rd.InItems(0) Is Tube Then
              Dim t As Tube = DirectCast(rd.InItems(0), Tube)
              tb.BaseMaster = t.BaseMaster
            End If
          End If
        Next
      End If

      'Solenoid Valve.
      For Each v As SolenoidValve In Me._tubingSystem.SolenoidValves
        Me._tubingSystem.SetSolenoidValveSize(v)
      Next

      'Compound Solenoid Valve.
      For Each v As CompoundSolenoidValve In Me._tubingSystem.CompoundSolenoidValves
        Me._tubingSystem.SetCompoundSolenoidValveSize(v)
      Next

      'Safety Shutoff Valve Kit.
      For Each v As SafetyShutoffValveKit In Me._tubingSystem.SafetyShutoffValveKits
        Me._tubingSystem.SetSafetyShutoffValveKitSize(v)
      Next

      'Triple.
      Dim dbranch As FixedBranch = Nothing
      ' The triple-branch master is looked up once and then reused for every triple branch. It is
      ' the first FixedBranch whose group key matches the division's BranchGroupKey and that is
      ' marked IsTriple. If none matches, each triple branch gets Nothing.
      For Each trip As TripleBranch In Me._tubingSystem.TripleBranches
        If dbranch Is Nothing Then
          For Each db As FixedBranch In FixedDatas.Branches
            ' Reads OutdoorUnitDivision with no null check, so a division must be set whenever
            ' triple branches exist.
            If db.GroupKey = Me._tubingSystem.OutdoorUnitDivision.BranchGroupKey AndAlso db.IsTriple Then
              dbranch = db
              Exit For
            End If
          Next
        End If

        trip.Master = dbranch
      Next

      'Reducer.
      For Each re As Reducer In Me._tubingSystem.Reducers
        ' A reducer fed by a tube gets the left-facing image, rotated to match the tube segment
        ' that ends at the reducer. A reducer without such a tube gets the top image and keeps its
        ' current angle.
        Dim shape As SdoImageShape = DirectCast(re.Shape, SdoImageShape)
        If re.InItems.Count > 0 AndAlso TypeOf re.InItems(0) Is Tube Then
          Dim ls As SdoPoint = Nothing, le As SdoPoint = Nothing
          Dim sameAsP0 As Tube = DirectCast(re.InItems(0), Tube)
          ' Finds which end of the inlet polyline touches the reducer pin. ls is that end vertex
          ' and le is its neighbour, so the angle follows the last segment before the reducer.
          If sameAsP0.Shape.Vertexes.Item(0).Identical(re.Shape.Pin) Then
            ls = sameAsP0.Shape.Vertexes.Item(0)
            le = sameAsP0.Shape.Vertexes.Item(1)
          Else
            ls = sameAsP0.Shape.Vertexes.Item(sameAsP0.Shape.Vertexes.Count - 1)
            le = sameAsP0.Shape.Vertexes.Item(sameAsP0.Shape.Vertexes.Count - 2)
          End If

          shape.Image = Me._root.ImageManager.GetImage("reducer_left")
          ' GetLineAngle gives radians and the shape angle is in degrees; for example, π/2 becomes
          ' 90.
          shape.Angle = SdoTools.GetLineAngle(le, ls) * 180 / Math.PI
        Else
          shape.Image = Me._root.ImageManager.GetImage("reducer_top")
        End If
        re.Shape.Refresh()
      Next

      'Header.
      For Each v As HeaderJoint In Me._tubingSystem.HeaderJoints
        v.Master = SetHeaderSize(v)
      Next

      'Branch.
      For Each br As Branch In Me._tubingSystem.Branches
        ' totalCapacity starts at zero; the zero test further down depends on this.
        Dim totalCapacity As Double = 0
        Dim bAsMainTube As Boolean = False

        ' In 国内 mode, a branch counts as main-side only when there are several outdoor units, it
        ' connects to an outdoor unit, and its inlet tube comes from an outdoor unit or from
        ' another branch that connects to one. In 海外版 mode, any branch that connects to an outdoor
        ' unit counts, again only with several outdoor units.
        Select Case Me._root.ApplicationMode
          Case Root.ApplicationModeKeys.国内
            If Me._tubingSystem.OutdoorUnits.Count > 1 AndAlso br.IsConnectOutdoorUnit AndAlso br.InItems.Count > 0 AndAlso TypeOf br.InItems(0) Is Tube Then
              Dim inTube As Tube = DirectCast(br.InItems(0), Tube)

              If inTube.InItems.Count > 0 Then
                If TypeOf inTube.InItems(0) Is OutdoorUnit Then
                  bAsMainTube = True
                ElseIf TypeOf inTube.InItems(0) Is Branch AndAlso DirectCast(inTube.InItems(0), Branch).IsConnectOutdoorUnit Then
                  '2018/06/20 接手OU接続分岐を直列に接続した分岐からOU容量を取得する対応
                  bAsMainTube = True
                End If
              End If
            End If

          Case Root.ApplicationModeKeys.海外版
            If Me._tubingSystem.OutdoorUnits.Count > 1 Then
              bAsMainTube = br.IsConnectOutdoorUnit
            End If
        End Select

        'Branch直下にOU接続がある
        If (bAsMainTube = True) Then
          ' Used only when a set outdoor unit exists and the branch's first output is the main
          ' tube itself. Capacity is then that unit's 50 Hz or 60 Hz cooling value, chosen by the
          ' document's cycle property.
          If Not Me._tubingSystem.SetOutdoorUnit Is Nothing AndAlso br.OutItems.Count > 0 AndAlso TypeOf br.OutItems(0) Is Tube AndAlso br.OutItems(0) Is Me._tubingSystem.MainTube Then
            '分岐出ていが主管である　＝　対となるOUが確定している
            totalCapacity = Convert.ToDouble(If(Me._tubingSystem.OwnerCollection.Document.Properties.Cycle = CycleKeys.Hz50, Me._tubingSystem.SetOutdoorUnit.Cool50Hz, Me._tubingSystem.SetOutdoorUnit.Cool60Hz))
          End If

          ' For a Double, a comparison with Nothing tests for 0, so this falls back to the summed
          ' capacity of the outdoor units above the branch whenever the set-unit path did not
          ' apply.
          If totalCapacity = Nothing Then
            totalCapacity = Me._tubingSystem.Connection.GetTopConnectedOutdoorUnitsCapacity(br)
          End If
        Else
          ' For an indoor-side branch, capacity is the total of the indoor units below it, capped
          ' at the outdoor total; for example, 70 below with 61.5 outdoor gives 61.5.
          totalCapacity = Me._tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(br, False, Nothing)

          If totalCapacity > mainTotalCapacity Then
            totalCapacity = mainTotalCapacity
          End If
        End If

        ' The branch master is chosen from the final capacity, so an error in the capacity steps
        ' above changes the fitting that gets drawn.
        br.Master = Me._tubingSystem.SetBranchSize(totalCapacity, br)

        If Not br.Shape Is Nothing Then
          If Not br.Master Is Nothing Then
            '2015/12/04 21系機器新規対応
            'REMSの時は下方ブランチはそのまま
            If (Me._root.RenewalSupported = True) Then
              If br.Master.IsTees = True Then
                ' Tees master in heat-pump mode without the flag gives the branch image; otherwise
                ' it gives the tees image with True.
                If (Me._tubingSystem.OperationMode = OperationModeKeys.HeatPump) AndAlso (br.UseTeesImage = False) Then
                  'REMSの下方ブランチはそのまま
                  SetBanchImage(br)
                Else
                  '入力で「Tees」が選択されている場合はそのまま
                  SetTeesImage(br, True)
                End If
              Else
                ' Non-tees master in heat-pump mode with the flag set gives the tees image with
                ' False; otherwise it gives the branch image.
                If (Me._tubingSystem.OperationMode = OperationModeKeys.HeatPump) AndAlso (br.UseTeesImage = True) Then
                  'REMSの入力された下方ブランチ
                  SetTeesImage(br, False)
                Else
                  '入力で「三分岐」が選択されている場合はそのまま
                  SetBanchImage(br)
                End If
              End If
            Else
              '入力が「Tees」
              If br.Master.IsTees = True Then
                SetTeesImage(br, True)
              Else
                SetBanchImage(br)
              End If
            End If
          End If
        Else
          '機外ブランチのときmasterを見ない
          If br.IsConnectOutdoorUnit Then
            SetTeesImage(br, True)
          Else
            SetBanchImage(br)
          End If
        End If

      Next
    End If
  End Sub

  Public Overrides Sub GenerateTubingAccessories()
    ' The base accessory generation runs first; this override then changes kit flags and draws the
    ' accessory images.
    MyBase.GenerateTubingAccessories()
    'Cleanless Piping Kit.
    If Me._tubingSystem.OutdoorUnitDivision Is Nothing Then
      ' With no outdoor unit division, every tube loses its cleanless kit flag and master.
      For Each tb As Tube In Me._tubingSystem.Tubes
        tb.CleanlessPipingKitConnected = False
        tb.CleanlessPipingKitMaster = Nothing
      Next
    Else
      For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
        ' Only outdoor units whose master names a cleanless piping kit change anything here.
        If ou.Master.CleanlessPipingKit <> "" Then
          Dim outTube As Tube = Nothing

          If ou.OutItems.Count > 0 Then
            '2015/10/13 21系事前対応
            'OU直下定圧弁を採用したのでクリーンレス技術を前提とする改造キットは適用外となり、
            'OU直下Tubeのステータスが常に[クリーンレス技術を前提とする改造キット取付済]となるので、
            '強制クリアする
            outTube = DirectCast(ou.OutItems(0), Tube)
            outTube.CleanlessPipingKitConnected = False
            outTube.CleanlessPipingKitMaster = Nothing
          End If

          ' The flag on the first tube out of the unit is set again only when the kit is not
          ' IsNaizo. When the unit has no output tube, outTube stays Nothing and this check skips
          ' it.
          If Not FixedDatas.CleanlessPipingKits.IsNaizo(ou.Master.CleanlessPipingKit) AndAlso ou.OutItems.Count > 0 Then
            outTube.CleanlessPipingKitConnected = True
          End If
        End If
      Next
    End If

    ' These hold the midpoint, direction and angle of the current tube, and the row position of
    ' the next accessory.
    Dim tubeAccessoryCount As Integer
    Dim lineDirection As LineDirectionKeys
    Dim angle As Double
    Dim pos As SdoPoint

    For Each tb As Tube In Me._tubingSystem.Tubes
      tubeAccessoryCount = 0

      If tb.BallValveConnected Then tubeAccessoryCount += 1
      If tb.RAPValveConnected Then tubeAccessoryCount += 1
      If tb.EEEValveConnected Then tubeAccessoryCount += 1
      If tb.CleanlessPipingKitConnected Then tubeAccessoryCount += 1 'cleanless piping kit.

      ' Accessories are laid out in a row centred on the tube midpoint, with 150 units reserved
      ' for each one. For two accessories on a horizontal tube, the row starts 150 to the left of
      ' the midpoint and moves right by 150 after each image.
      If tubeAccessoryCount > 0 Then
        angle = 0
        ' lineDirection and angle are assigned only through this call, so the direction used below
        ' always belongs to the current tube.
        pos = Me._root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(tb.Shape, lineDirection, angle)

        If lineDirection = LineDirectionKeys.Vertical Then
          ' On vertical tubes the row starts above the midpoint and steps downward (Y decreasing)
          ' as each image is placed.
          pos.Y += (150 * tubeAccessoryCount) / 2
        Else
          pos.X -= (150 * tubeAccessoryCount) / 2
        End If

        'Cleanless Piping Kit.
        If tb.CleanlessPipingKitConnected Then
          Dim lsDirect As SdoPoint = Nothing, leDirect As SdoPoint = Nothing, kitPos As New SdoPoint, sameAsP0 As Boolean
          Dim ou As OutdoorUnit

          ' The kit image is drawn only when the tube's first input is an outdoor unit. The end
          ' segment that touches the unit's pin is used to place it.
          If tb.InItems.Count > 0 AndAlso TypeOf tb.InItems(0) Is OutdoorUnit Then
            ou = DirectCast(tb.InItems(0), OutdoorUnit)
            sameAsP0 = tb.Shape.Vertexes.Item(0).Identical(ou.Shape.Pin)
            If sameAsP0 = True Then
              lsDirect = tb.Shape.Vertexes.Item(0)
              leDirect = tb.Shape.Vertexes.Item(1)
            Else
              lsDirect = tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1)
              leDirect = tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 2)
            End If

            ' The kit is moved to the middle of that end segment only when the end X gives 100
            ' modulo 200; for example, X = 1300 qualifies. Otherwise kitPos stays a freshly
            ' created SdoPoint.
            If (lsDirect.X Mod 200) = 100 Then
              kitPos = New SdoPoint((lsDirect.X + leDirect.X) / 2, (lsDirect.Y + leDirect.Y) / 2)
            End If

            Dim lineDirectionCP As LineDirectionKeys
            ' The segment's own orientation chooses the image: the upright image only for a
            ' vertical segment, the left-facing image for horizontal or slanted ones.
            If (lsDirect.Y = leDirect.Y) Then
              lineDirectionCP = LineDirectionKeys.Horizontal
            ElseIf (lsDirect.X = leDirect.X) Then
              lineDirectionCP = LineDirectionKeys.Vertical
            Else
              lineDirectionCP = LineDirectionKeys.Others
            End If

            Dim cleanlessPipingKitShape As SdoShape = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(tb.Floor.Page.Shapes, kitPos, If(lineDirectionCP = LineDirectionKeys.Vertical, "cleanless_pipingkit", "cleanless_pipingkit_left"), ObjectTypeKeys.洗浄レス配管キット, ReservedLayerKeys.AssembleAccessory)
            Dim tag As New ShapeTagItem(ObjectTypeKeys.洗浄レス配管キット, Nothing)
            tag.SubItem = tb
            cleanlessPipingKitShape.Tag = tag

            ' After the kit, the row position moves by only 20, not the 150 used for the valves.
            If lineDirection = LineDirectionKeys.Vertical Then
              pos.Y -= 20
            Else
              pos.X += 20
            End If

            '2015/10/13 21系事前対応
            For Each kit As CleanlessPipingKit In Me._tubingSystem.CleanlessPipingKits
              If kit.OutdoorUnitKey = ou.Key Then
                kit.Shape = DirectCast(cleanlessPipingKitShape, SdoImageShape)
                tb.CleanlessPipingKitMaster = kit.Master
              End If
            Next
          End If
        End If

        'ballvalve.
        If tb.BallValveConnected Then
          Dim ballValveShape As SdoImageShape = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(tb.Floor.Page.Shapes, pos, "ballvalve_h", ObjectTypeKeys.ボールバルブ, ReservedLayerKeys.AssembleAccessory)
          Dim tag As New ShapeTagItem(ObjectTypeKeys.ボールバルブ, Nothing)
          tag.SubItem = tb
          ballValveShape.Tag = tag

          If lineDirection = LineDirectionKeys.Vertical Then
            pos.Y -= 150
          Else
            pos.X += 150
          End If

          ' The ball valve is rotated to the tube angle; it is converted from radians to degrees
          ' like the reducer angle.
          ballValveShape.Angle = angle * 180 / Math.PI
          ballValveShape.Refresh()
        End If

        'rapvalve.
        If tb.RAPValveConnected Then
          Dim rapValveShape As SdoImageShape = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(tb.Floor.Page.Shapes, pos, "rap_valve", ObjectTypeKeys.ガス管弁キット, ReservedLayerKeys.AssembleAccessory)
          Dim tag As New ShapeTagItem(ObjectTypeKeys.ガス管弁キット, Nothing)
          tag.SubItem = tb
          rapValveShape.Tag = tag

          If lineDirection = LineDirectionKeys.Vertical Then
            pos.Y -= 150
          Else
            pos.X += 150
          End If

          ' RAPValveShape is updated only for tubes that have at least one accessory; a tube with
          ' none keeps whatever value it had.
          tb.RAPValveShape = rapValveShape
        Else
          tb.RAPValveShape = Nothing
        End If

        'EEE.
        If tb.EEEValveConnected Then
          ' The EEE valve image is chosen by direction instead of being rotated.
          Dim eeeValveShape As SdoImageShape = Me._root.MainWindow.SdoWrapper.SpgAddSdoImageShape(tb.Floor.Page.Shapes, pos, If(lineDirection = LineDirectionKeys.Vertical, "eeevalve_v", "eeevalve_h"), ObjectTypeKeys.EEEバルブ, ReservedLayerKeys.AssembleAccessory)
          Dim tag As New ShapeTagItem(ObjectTypeKeys.EEEバルブ, Nothing)
          tag.SubItem = tb
          eeeValveShape.Tag = tag

          If lineDirection = LineDirectionKeys.Vertical Then
            pos.Y -= 150
          Else
            pos.X += 150
          End If
        End If
      End If
    Next
  End Sub

  Public Overrides Sub RefreshUnitFunctionPoints(mode As InputModeTypes)
    ' Each case clears and rebuilds the connect points for its mode. Modes with an empty case
    ' leave the existing points untouched.
    Select Case mode
      Case InputModeTypes.冷媒配管, InputModeTypes.Transform, InputModeTypes.テキスト, InputModeTypes.TubeRectangle
      Case InputModeTypes.Tentative
      Case InputModeTypes.Select
      Case InputModeTypes.AirPurgingUnit, InputModeTypes.Branch, InputModeTypes.IceThermalStorageUnit, InputModeTypes.IndoorUnit, InputModeTypes.OutdoorUnit, InputModeTypes.ServiceValve, InputModeTypes.UtilityKit
        For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
          Dim shape As SdoImageShape = ou.Shape
          shape.FunctionPoints.Clear()
          ' An outdoor unit gets a single connect point at its pin.
          shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X, shape.Pin.Y, 0, False, False, "")
          shape.Refresh()
          shape = Nothing
        Next

        For Each iu As IndoorUnit In Me._tubingSystem.IndoorUnits
          Dim shape As SdoImageShape = iu.Shape
          shape.FunctionPoints.Clear()
          ' A twin outdoor-unit indoor unit gets two points on either side of its pin. The offset
          ' is 10, or 300 in 平面図 drawing mode.
          If Not iu.MasterDivision Is Nothing AndAlso iu.MasterDivision.TwinOutdoorUnit Then
            Dim offset As Double = 10
            If Me._tubingSystem.DrawingMode = DrawingModeKeys.平面図 Then
              offset = 300
            End If

            shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X - offset, shape.Pin.Y, 0, False, False, "")
            shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X + offset, shape.Pin.Y, 0, False, False, "")
          ElseIf (Me._tubingSystem.GroupKey = 600 OrElse Me._tubingSystem.GroupKey = 610) AndAlso Not (Me._tubingSystem.SetOutdoorUnit Is Nothing) Then
            Select Case Me._tubingSystem.SetOutdoorUnit.UnitSize
              Case 850, 1120, 1400
                '100系850タイプには 例外 Ver2でIndoor1台の場合点追加
                If iu.InItems.Count = 0 Then
                  '入力機器(Indoor)一台の時(アウトプットのみ)
                  shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X - 20, shape.Pin.Y, 0, False, False, "")
                  shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X + 20, shape.Pin.Y, 0, False, False, "")
                End If
              Case 1600
                If iu.InItems.Count = 0 Then
                  '入力機器(Indoor)一台の時(アウトプットのみ)
                  shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X - 10, shape.Pin.Y, 0, False, False, "")
                  shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X + 10, shape.Pin.Y, 0, False, False, "")
                End If
            End Select
          Else
            shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X, shape.Pin.Y, 0, False, False, "")
          End If
          shape.Refresh()
          shape = Nothing
        Next
      Case InputModeTypes.PowerSwitch, InputModeTypes.電源配線
        For Each ou As OutdoorUnit In Me._tubingSystem.OutdoorUnits
          Dim shape As SdoImageShape = ou.Shape
          shape.FunctionPoints.Clear()
          shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X, shape.Pin.Y, 0, False, False, "")
          '2015/09/11 段にした場合 対応
          If Not Me._tubingSystem.OutdoorUnitDivision Is Nothing AndAlso Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PACSTP1_P336x2 Then
            shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X - 10, shape.Pin.Y, 0, False, False, "")
            shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X + 10, shape.Pin.Y, 0, False, False, "")
          End If

          shape.Refresh()
          shape = Nothing
        Next

        For Each iu As IndoorUnit In Me._tubingSystem.IndoorUnits
          Dim shape As SdoImageShape = iu.Shape
          shape.FunctionPoints.Clear()

          'Ver.2.2リリース指摘事項 2014/9/22
          If iu.Master.PowerSupplyKey = PowerWireTypeKeys.単相 Then
            shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X - 10, shape.Pin.Y, 0, False, False, "")
            shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X + 10, shape.Pin.Y, 0, False, False, "")
          Else
            shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, shape.Pin.X, shape.Pin.Y, 0, False, False, "")
          End If

          shape.Refresh()
          shape = Nothing
        Next
      Case InputModeTypes.Slush, InputModeTypes.Valve
    End Select
  End Sub

  Public Overrides Sub RefreshPowerSupplyWiringDecoration()
    Dim imageSize As New SdoSize(20, 20), si As SdoImageShape = Nothing
    Dim sp As New SdoPoint, lineDirection As LineDirectionKeys

    ' Without a page there is nothing to draw on, so the method returns before touching any layer.
    If Me._tubingSystem.SdoPage Is Nothing Then Return

    ' The whole Dimension layer is cleared first, so repeated calls do not stack decorations. Any
    ' other shape placed on that layer is removed too.
    Me._root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(Me._tubingSystem.SdoPage, ReservedLayerKeys.Dimension)

    For Each pw As PowerWire In Me._tubingSystem.PowerWires
      If pw.Shape Is Nothing Then Continue For

      'Bend.
      sp = Me._root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(pw.Shape, lineDirection)
      ' On a vertical wire that feeds an outdoor unit, the slash moves 20 units toward smaller Y.
      If lineDirection = LineDirectionKeys.Vertical AndAlso pw.PWOutItems.Count > 0 AndAlso TypeOf pw.PWOutItems(0) Is OutdoorUnit Then
        sp.Y -= 20
      End If

      If lineDirection <> LineDirectionKeys.Others Then
        ' The slash has 2 strokes for single-phase wire and 3 otherwise. It is drawn only on
        ' horizontal or vertical wires, and the last argument tells the slash which way the wire
        ' runs.
        AddSlush(sp, If(pw.Type = PowerWireTypeKeys.単相, 2, 3), ReservedLayerKeys.Dimension, If(pw.Type = PowerWireTypeKeys.単相, SpgDrawingConfig.PowerSupplyWire_Single, SpgDrawingConfig.PowerSupplyWire_Multiple), lineDirection = LineDirectionKeys.Horizontal)
      End If
    Next

    'Text.
    For Each psw As PowerSwitch In Me._tubingSystem.PowerSwitches
      If psw.Shape Is Nothing Then Continue For

      If psw.PWOutItems.Count > 0 AndAlso TypeOf psw.PWOutItems(0) Is PowerWire Then
        Dim pw As PowerWire = DirectCast(psw.PWOutItems(0), PowerWire)
        Dim ss, es As SdoPoint, b As Boolean = False

        ss = New SdoPoint
        es = New SdoPoint

        ' ss is the wire end at the switch pin and es is its neighbour. If neither end of the wire
        ' touches the pin, b stays false and nothing is drawn.
        If psw.Shape.Pin.Identical(pw.Shape.Vertexes.Item(0)) Then
          ss = pw.Shape.Vertexes.Item(0)
          es = pw.Shape.Vertexes.Item(1)
          b = True
        ElseIf psw.Shape.Pin.Identical(pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1)) Then
          ss = pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1)
          es = pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 2)
          b = True
        End If

        ' Decorations are drawn only when the wire leaves the switch along a horizontal segment.
        If b AndAlso ss.Y = es.Y And ss.X <> es.X Then
          '左下から出ているときtrue。
          Dim lt As Boolean = ss.X < es.X

          'Elbow.
          si = Me._tubingSystem.SdoPage.Shapes.AddImage(sp, imageSize, Me._root.ImageManager.GetImage("elb"), ReservedLayerKeys.Dimension)
          si.PinType = SdoShapePinTypes.CenterMiddle

          ' When the wire heads toward larger X, the elbow is centred 30 units on the opposite
          ' side (pin X − 30); otherwise it is at pin X + 30.
          If lt Then
            si.Pin = New SdoPoint(psw.Shape.Pin.X - 10 - 20, psw.Shape.Pin.Y)
          Else
            si.Pin = New SdoPoint(psw.Shape.Pin.X + 10 + 20, psw.Shape.Pin.Y)
          End If
          si.Width = 40
          si.Height = 20
          si.Refresh()

          'Switch char.
          Dim c As Char, sText As String
          ' The switch letter counts up from 'a' by IndexOf; for example, IndexOf 2 gives 'c'. It
          ' sits 25 units beyond the elbow, away from the wire.
          c = Chr(Asc("a") + psw.IndexOf)
          sText = c.ToString
          sp = New SdoPoint(si.Pin.X + If(lt, -25, 25), si.Pin.Y)
          Dim ti As SdoTextShape = Me._tubingSystem.SdoPage.Shapes.AddText(sp.X, sp.Y, sText, ReservedLayerKeys.Dimension)
          ti.PinType = SdoShapePinTypes.CenterMiddle
          ti.TextFontName = Me._root.RootRunArgs.InformationFontName
          ti.TextFontHeight = CShort(Me._root.RootRunArgs.InfomationTextBaseHeight)
          ti.Refresh()

          'SwitchTextがある場合追加表示
          sText = psw.SwitchText
          ' Calling Length requires SwitchText to be a string, not Nothing. The text is anchored
          ' at the switch's top corner on the elbow side, so it grows away from the switch.
          If sText.Length > 0 Then
            Dim si2 As SdoImageShape = psw.Shape
            sp = New SdoPoint(si2.Pin.X + If(lt, -si2.Width / 2, si2.Width / 2), si2.Pin.Y - si2.Height / 2)
            Dim ti2 As SdoTextShape = Me._tubingSystem.SdoPage.Shapes.AddText(sp.X, sp.Y, sText, ReservedLayerKeys.Dimension)
            ti2.PinType = If(lt, SdoShapePinTypes.RightBottom, SdoShapePinTypes.LeftBottom)
            ti2.TextFontName = Me._root.RootRunArgs.InformationFontName
            ti2.TextFontHeight = 11
            ti2.Refresh()
          End If

          'ELBテキストがある場合追加表示
          sText = psw.ELBText
          If sText.Length > 0 Then
            ' The ELB text is anchored 5 units inside the elbow's top edge, on the side nearest
            ' the switch.
            sp = New SdoPoint(si.Pin.X + If(lt, si.Width / 2 - 5, -si.Width / 2 + 5), si.Pin.Y - si.Height / 2)
            Dim ti2 As SdoTextShape = Me._tubingSystem.SdoPage.Shapes.AddText(sp.X, sp.Y, sText, ReservedLayerKeys.Dimension)
            ti2.PinType = If(lt, SdoShapePinTypes.LeftBottom, SdoShapePinTypes.RightBottom)
            ti2.TextFontName = Me._root.RootRunArgs.InformationFontName
            ti2.TextFontHeight = 11
            ti2.Refresh()
          End If

        End If
      End If
    Next

    Select Case Me._tubingSystem.PowerSupplyWiringType
      ' For the multi-outdoor-unit wiring types, only the first wire that runs from exactly one
      ' outdoor unit to exactly one indoor unit gets a letter.
      Case PowerSupplyWiringTypeKeys.MultiOU_Wiring, PowerSupplyWiringTypeKeys.MultiOU_TerminalBlock
        'Connect port.
        For Each pw As PowerWire In Me._tubingSystem.PowerWires
          'OU = Onlyでダブル以上を換算する
          If pw.PWInItems.Count = 1 AndAlso TypeOf pw.PWInItems(0) Is OutdoorUnit And pw.PWOutItems.Count = 1 AndAlso TypeOf pw.PWOutItems(0) Is IndoorUnit Then
            Dim c As Char, sText As String
            ' This letter follows the switch letters: with 3 switches it is 'd'.
            c = Chr(Asc("a") + Me._tubingSystem.PowerSwitches.Count)
            sText = c.ToString

            sp = Me._root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(pw.Shape, lineDirection)

            If lineDirection = LineDirectionKeys.Vertical Then
              ' The letter is offset 10 units across the wire: to larger X on vertical wires, to
              ' larger Y on horizontal ones.
              sp = New SdoPoint(sp.X + 10, sp.Y)
            Else
              sp = New SdoPoint(sp.X, sp.Y + 10)
            End If

            Dim ti As SdoTextShape = Me._tubingSystem.SdoPage.Shapes.AddText(sp.X, sp.Y, sText, ReservedLayerKeys.Dimension)
            ti.PinType = If(lineDirection = LineDirectionKeys.Vertical, SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.CenterTop)
            ti.TextFontName = Me._root.RootRunArgs.InformationFontName
            ti.TextFontHeight = CShort(Me._root.RootRunArgs.InfomationTextBaseHeight)

            ti.Refresh()

            Exit For
          End If
        Next
    End Select

    'Pull box
    Dim spacs As New SdoPointAndCountArray
    For Each pw As PowerWire In Me._tubingSystem.PowerWires
      Dim flag = False

      ' In building-multi divisions, wires connected to any outdoor unit are left out of the pull
      ' box count.
      If IsBuildingMulti(Me._tubingSystem.OutdoorUnitDivision) Then
        Dim ous As New List(Of OutdoorUnit)
        Me._tubingSystem.Connection.GetPoweryWireConnectedOutdoorUnits(pw, ous)
        If ous.Count > 0 Then
          flag = True
        End If
      End If

      If Not pw.Shape Is Nothing AndAlso flag = False Then
        ' Both end vertices of each counted wire go into spacs, which keeps a Count for each
        ' point.
        spacs.Add(pw.Shape.Vertexes.Item(0), Nothing)
        spacs.Add(pw.Shape.Vertexes.Item(pw.Shape.Vertexes.Count - 1), Nothing)
      End If
    Next

    For i As Integer = 0 To spacs.Count - 1
      Dim spac As SdoPointAndCount = spacs.Item(i)
      ' A pull box is drawn only where three or more wire ends meet. It is resized to 10×10 and
      ' centred on that point.
      If spac.Count >= 3 Then
        si = Me._tubingSystem.SdoPage.Shapes.AddImage(sp, imageSize _
         , Me._root.ImageManager.GetImage("pullbox") _
         , ReservedLayerKeys.Dimension)
        si.Height = 10
        si.Width = 10
        si.PinType = SdoShapePinTypes.CenterMiddle
        si.Pin = New SdoPoint(spac.Point.X, spac.Point.Y)
        si.Refresh()
      End If
    Next

  End Sub

End Class

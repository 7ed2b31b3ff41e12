' Keeps a tubing system's drawing and electrical details up to date. It draws a border snapped to
' a 200-unit grid around the page's shapes, assigns control wiring group keys to the selected
' indoor units, tests what a control wire's ends touch, and fills in power switch and ELB size
' texts. The two group methods share _indoorUnits and both finish with CorrectControlWireGroupKey,
' so the keys in use stay 1..n with no gaps. RefreshELBandPowerSwitchCapacity reads
' _powerSupplyWiringTypeKey, which only SelectPowerWiringTypeKey sets. When no size text is found,
' it falls back to the table lookup in GetSyadankiKaiheikiSize.
Imports Belnedex.BaseCollections
Imports Belnedex.DrawingObjects
Imports Belnedex.Utilities

Namespace DocumentObjects

    Partial Public Class TubingSystem

        Inherits DocumentObjects.DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

        ''' <summary>
        ''' Redraws the border shape and records its rectangle in _borderRect. On every path that
        ''' draws no border, _borderRect becomes a new default SdoRectRegion instead of keeping the
        ''' previous rectangle.
        ''' </summary>
        Public Sub UpdateSystemBorder()

            If _sdoPage Is Nothing OrElse DrawingMode = DrawingModeKeys.平面図 Then
                _borderRect = New Belnedex.DrawingObjects.SdoRectRegion
                Return
            End If

            Dim borderRect As New Belnedex.DrawingObjects.SdoRectRegion(0, 0, 0, 0)
            Dim z As Integer = 0

            ' Removing the previous border before measuring keeps the old border shape from
            ' widening the new bounds.
            _root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(_sdoPage, PpgGlobalModule.ReservedLayerKeys.SystemBorder)

            borderRect.InitMaxMin()
            For Each oShape As Belnedex.DrawingObjects.SdoShape In _sdoPage.Shapes
                ' Grid and wiring-decoration shapes are skipped so they never stretch the border.
                ' z counts every other shape, including one whose edges lie off the paper and so
                ' moved no edge.
                If Not oShape.LayerKey = ReservedLayerKeys.Grid And Not oShape.LayerKey = ReservedLayerKeys.PowerSupplyWiringDecoration Then
                    If oShape.RectRegion.X1 < borderRect.X1 And oShape.RectRegion.X1 >= 0 Then
                        borderRect.X1 = oShape.RectRegion.X1
                    End If
                    If oShape.RectRegion.Y1 < borderRect.Y1 And oShape.RectRegion.Y1 >= 0 Then
                        borderRect.Y1 = oShape.RectRegion.Y1
                    End If
                    If oShape.RectRegion.X2 > borderRect.X2 And oShape.RectRegion.X2 <= _sdoPage.PaperSize.Width Then
                        borderRect.X2 = oShape.RectRegion.X2
                    End If
                    If oShape.RectRegion.Y2 > borderRect.Y2 And oShape.RectRegion.Y2 <= _sdoPage.PaperSize.Height Then
                        borderRect.Y2 = oShape.RectRegion.Y2
                    End If
                    z += 1
                End If
            Next

            ' An edge moves only for a shape inside the paper: left or top at 0 or more, right or
            ' bottom within the paper size. An edge still at Double.MaxValue or Double.MinValue
            ' therefore means no shape qualified, and it falls back to the paper edge.
            If borderRect.X1 = Double.MaxValue Then borderRect.X1 = 0
            If borderRect.Y1 = Double.MaxValue Then borderRect.Y1 = 0
            If borderRect.X2 = Double.MinValue Then borderRect.X2 = _sdoPage.PaperSize.Width
            If borderRect.Y2 = Double.MinValue Then borderRect.Y2 = _sdoPage.PaperSize.Height
            borderRect.Optimize()

            ' A border is drawn only when at least one counted shape exists and the system has at
            ' least one outdoor unit.
            If z > 0 And OutdoorUnits.Count > 0 Then
                ' Left and top are floored to a multiple of 200, and right and bottom are raised
                ' to the next multiple at or above. For example, X1 350 gives 200, X2 401 gives
                ' (400\200)*200+200 = 600, and X2 400 stays 400. CLng rounds before the integer
                ' division.
                borderRect.X1 = (CLng(borderRect.X1) \ 200) * 200
                borderRect.Y2 = (CLng(borderRect.Y2 - 1) \ 200) * 200 + 200
                borderRect.X2 = (CLng(borderRect.X2 - 1) \ 200) * 200 + 200
                borderRect.Y1 = (CLng(borderRect.Y1) \ 200) * 200

                ' Placing the rectangle on the SystemBorder layer lets the next call's
                ' RemoveShapesByLayerKey find and delete it.
                Dim oShape As Belnedex.DrawingObjects.SdoShape = _sdoPage.Shapes.AddRectangle(borderRect.X1, borderRect.Y1, borderRect.X2, borderRect.Y2, PpgGlobalModule.ReservedLayerKeys.SystemBorder)
                oShape.LineColor = PpgGlobalModule.SpgDrawingConfig.SystemBorderColor

                ' The border is reordered against LastGridShape only when that shape is set and
                ' still on this page.
                If Not LastGridShape Is Nothing AndAlso _sdoPage.Shapes.Contains(LastGridShape) Then
                    _sdoPage.Shapes.SetOrderFront(oShape, LastGridShape)
                End If

                oShape.Refresh()

                _borderRect = borderRect
            Else
                _borderRect = New Belnedex.DrawingObjects.SdoRectRegion
            End If

        End Sub

        ''' <summary>
        ''' Puts every selected indoor unit (an image shape tagged with an IndoorUnit) into one new
        ''' control wiring group, then renumbers the keys. Key 0 is treated as ungrouped throughout.
        ''' </summary>
        Public Sub SetControlWiringGroupKey()

            Dim iiList As New List(Of Lorvolin.DocumentObjects.IndoorUnit)
            For Each oShape As Belnedex.DrawingObjects.SdoShape In _sdoPage.Selection
                If oShape.ShapeType = SdoShapeTypes.イメージ AndAlso TypeOf oShape.Tag Is IndoorUnit Then
                    Dim iu As IndoorUnit = CType(oShape.Tag, IndoorUnit)
                    iiList.Add(iu)
                End If
            Next

            For Each iu As IndoorUnit In iiList
                Dim c As Integer = iu.ControlWiringGroupKey
                ' A two-member group would be left with one member once a selected unit leaves, so
                ' that whole group is dissolved. For example, if A and B share key 3 and A is
                ' selected, B also drops to 0. Groups of three or more keep their other members.
                If c > 0 AndAlso _indoorUnits.GetControlWiringGroupKeyUsedCount(c) = 2 Then
                    For Each x As IndoorUnit In _indoorUnits
                        If x.ControlWiringGroupKey = c Then
                            x.ControlWiringGroupKey = 0
                        End If
                    Next
                End If
            Next

            ' Clearing the selected units first means the new key is requested only after they
            ' have left their old groups.
            For Each iu As IndoorUnit In iiList
                iu.ControlWiringGroupKey = 0
            Next

            Dim key As Integer = _indoorUnits.GetFreeControlWiringGroupKey()
            For Each iu As IndoorUnit In iiList
                iu.ControlWiringGroupKey = key
            Next

            ' Renumbering closes any gaps left by the groups dissolved above.
            CorrectControlWireGroupKey()

        End Sub

        ''' <summary>
        ''' Removes the selected indoor units from their groups, dissolves any group left with a
        ''' single member, then renumbers the keys.
        ''' </summary>
        Public Sub ResetControlWiringGroupKey()

            Dim iiList As New List(Of Lorvolin.DocumentObjects.IndoorUnit)
            For Each oShape As Belnedex.DrawingObjects.SdoShape In _sdoPage.Selection
                If oShape.ShapeType = SdoShapeTypes.イメージ AndAlso TypeOf oShape.Tag Is IndoorUnit Then
                    Dim iu As IndoorUnit = CType(oShape.Tag, IndoorUnit)
                    iu.ControlWiringGroupKey = 0
                End If
            Next

            ' This check runs after all selected units are cleared. For example, in a group of
            ' three with two selected, the one unit left behind is cleared here.
            For Each iu As IndoorUnit In _indoorUnits
                If iu.ControlWiringGroupKey > 0 AndAlso _indoorUnits.GetControlWiringGroupKeyUsedCount(iu.ControlWiringGroupKey) = 1 Then
                    iu.ControlWiringGroupKey = 0
                End If
            Next

            CorrectControlWireGroupKey()

        End Sub

        ''' <summary>
        ''' Renumbers the control wiring group keys so the keys in use become 1..n in their original
        ''' order.
        ''' </summary>
        Private Sub CorrectControlWireGroupKey()

            Dim maxKey As Integer = _indoorUnits.GetMaxControlWiringGroupKey()
            Dim z As Integer = 1
            ' z advances only when key z is in use. For an unused z, every higher key shifts down
            ' by one and z is checked again, because it now holds the old z+1. For example, keys
            ' {1,3,3,5} with max 5 become {1,2,2,4} with max 4, then {1,2,2,3} with max 3, and the
            ' loop stops at z = 4.
            Do Until z > maxKey

                If _indoorUnits.GetControlWiringGroupKeyUsedCount(z) = 0 Then

                    Dim f As Boolean = False
                    For Each iu As IndoorUnit In _indoorUnits
                        If iu.ControlWiringGroupKey > z Then
                            iu.ControlWiringGroupKey -= 1
                            f = True
                        End If
                    Next

                    ' maxKey follows the shift, so the loop ends at the new highest key.
                    If f Then
                        maxKey -= 1
                    End If

                Else

                    z += 1

                End If

            Loop

        End Sub

        ''' <summary>
        ''' Returns True when either end vertex of the wire's shape lies on an image shape whose
        ''' tag's object type is 17 through 22 inclusive, or コントローラアダプタ. The first matching end ends
        ''' the search.
        ''' </summary>
        Public Function IsConnectedControler(ByVal wire As Lorvolin.DocumentObjects.ControlWire) As Boolean

            Dim r As Boolean = False
            For z As Integer = 0 To 1
                Dim pt As Belnedex.DrawingObjects.SdoPoint
                If z = 0 Then
                    pt = wire.Shape.Vertexes.Item(0)
                Else
                    pt = wire.Shape.Vertexes.Item(wire.Shape.Vertexes.Count - 1)
                End If

                Dim sh As Belnedex.DrawingObjects.SdoShape =
                    _root.MainWindow.SdoWrapper.SearchSdoShapeEx(Me.SdoPage, pt, ReservedLayerKeys.None, SdoShapeTypes.イメージ, Nothing)
                ' An end with no shape, or with an untagged shape, is skipped and the other end is
                ' still tested.
                If Not sh Is Nothing AndAlso Not sh.Tag Is Nothing Then
                    Dim ot As Lorvolin.PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(sh.Tag)
                    If (ot >= 17 AndAlso ot <= 22) OrElse _
                        ot = PpgGlobalModule.ObjectTypeKeys.コントローラアダプタ Then
                        r = True
                        Exit For
                    End If
                End If
            Next

            Return r

        End Function

        ''' <summary>
        ''' Returns True only when both ends of the wire lie on 室内機 image shapes.
        ''' </summary>
        Public Function IsConnectedIndoorUnit(ByVal wire As Lorvolin.DocumentObjects.ControlWire) As Boolean

            Dim r As Boolean = False

            Dim z As Integer = 0
            For q As Integer = 0 To 1
                Dim pt As Belnedex.DrawingObjects.SdoPoint
                If q = 0 Then
                    pt = wire.Shape.Vertexes.Item(0)
                Else
                    pt = wire.Shape.Vertexes.Item(wire.Shape.Vertexes.Count - 1)
                End If

                Dim sh As Belnedex.DrawingObjects.SdoShape =
                    _root.MainWindow.SdoWrapper.SearchSdoShapeEx(Me.SdoPage, pt, ReservedLayerKeys.None, SdoShapeTypes.イメージ, Nothing)
                ' An end on a tagged object of any other type stops the loop, and an end on
                ' nothing is skipped. Either way z stays below 2 and the result is False.
                If Not sh Is Nothing AndAlso Not sh.Tag Is Nothing Then
                    Dim ot As Lorvolin.PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(sh.Tag)
                    If ot = PpgGlobalModule.ObjectTypeKeys.室内機 Then
                        z += 1
                    Else
                        Exit For
                    End If
                End If
            Next

            If z = 2 Then
                r = True
            End If

            Return r

        End Function

        ''' <summary>
        ''' Opens the wiring type dialog. AllowTriple is turned off when any indoor unit's master
        ''' has PowerSupplyKey 三相. _powerSupplyWiringTypeKey changes only on OK, and the form is
        ''' disposed in both cases.
        ''' </summary>
        Public Sub SelectPowerWiringTypeKey()

            Dim form As New Lorvolin.DialogObjects.PowerSupplyWiringTypeSelectDialog(_root)

            Dim f As Boolean = False
            For Each iu As Lorvolin.DocumentObjects.IndoorUnit In _indoorUnits
                If Not iu.Master Is Nothing AndAlso iu.Master.PowerSupplyKey = Lorvolin.PpgGlobalModule.PowerWireTypeKeys.三相 Then
                    f = True
                    Exit For
                End If
            Next

            form.AllowTriple = Not f
            If form.ShowDialog = Windows.Forms.DialogResult.OK Then
                _powerSupplyWiringTypeKey = form.PowerSupplyWiringTypeKey
            End If
            form.Dispose()

        End Sub

        ''' <summary>
        ''' Sets SwitchText and ELBText for every power switch. With no outdoor units, nothing
        ''' happens and every switch keeps its previous texts.
        ''' </summary>
        Public Sub RefreshELBandPowerSwitchCapacity()

            If _outdoorUnits.Count() = 0 Then '室外機がない場合は処理を行わない

            Else

                Dim c As Integer = 0
                For Each ps As Lorvolin.DocumentObjects.PowerSwitch In _powerSwitches
                    If Connection.GetPowerSupplyWiringBottomConnectedObjectType(ps) = PpgGlobalModule.ObjectTypeKeys.室外機 Then
                        c += 1
                    End If
                Next

                ' The outer choice uses OutdoorUnitDivision.GroupKey. The non-outdoor path further
                ' down chooses by this system's own GroupKey.
                Select Case OutdoorUnitDivision.GroupKey

                    Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_E形エスパシオ

                        ' Switches are not cleared first in this branch, so a switch without a
                        ' main indoor unit keeps its old texts. The table fallback at the end of
                        ' the other branch is never reached from here.
                        For Each ps As Lorvolin.DocumentObjects.PowerSwitch In _powerSwitches

                            Select Case _powerSupplyWiringTypeKey
                                Case PpgGlobalModule.PowerSupplyWiringTypeKeys.電源配線2線式

                                    Dim obt As Lorvolin.PpgGlobalModule.ObjectTypeKeys = Connection.GetPowerSupplyWiringBottomConnectedObjectType(ps)
                                    If obt = PpgGlobalModule.ObjectTypeKeys.室外機 Then '室外機に直結の場合

                                        ps.SwitchText = _outdoorUnits.Typical.Master.PowerSwitchSizeText
                                        ps.ELBText = _outdoorUnits.Typical.Master.ELBSizeText

                                    Else '室内機に直結の場合

                                        Dim iu As Lorvolin.DocumentObjects.IndoorUnit = Connection.GetSwitchConnectedMainIndoorUnit(ps)
                                        If Not iu Is Nothing Then
                                            ps.SwitchText = iu.Master.PowerSwitchSizeText
                                            ps.ELBText = iu.Master.ELBSizeText
                                        End If

                                    End If

                                Case Else

                                    Dim iu As Lorvolin.DocumentObjects.IndoorUnit = Connection.GetSwitchConnectedMainIndoorUnit(ps)
                                    If Not iu Is Nothing Then

                                        ' The wiring type ID comes from the unit's division unless
                                        ' the unit's own master gives a positive ID, which takes
                                        ' priority.
                                        Dim wrc As Integer
                                        wrc = iu.MasterDivision.PowerSupplyWiringTypeID
                                        If iu.Master.PowerSupplyWiringTypeID > 0 Then
                                            wrc = iu.Master.PowerSupplyWiringTypeID
                                        End If

                                        ' The lookup key combines that ID, the typical outdoor
                                        ' unit's model name and the system's total indoor unit
                                        ' count. A missing key blanks both texts.
                                        Dim key As String = PpgGlobalModule.MakePowerSupplyTableKey(wrc, _outdoorUnits.Typical.Master.ModelName, _indoorUnits.Count)
                                        If Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyTable.ContainsKey(key) Then
                                            ps.SwitchText = Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyTable(key).PowerSwitchSizeText
                                            ps.ELBText = Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyTable(key).ELBSizeText
                                        Else
                                            ps.SwitchText = ""
                                            ps.ELBText = ""
                                        End If

                                    End If

                            End Select

                        Next

                    Case Else

                        For Each ps As Lorvolin.DocumentObjects.PowerSwitch In _powerSwitches

                            ' Clearing both texts first lets the emptiness check at the end of
                            ' this loop see only what this pass found.
                            ps.SwitchText = ""
                            ps.ELBText = ""

                            Dim obt As Lorvolin.PpgGlobalModule.ObjectTypeKeys = Connection.GetPowerSupplyWiringBottomConnectedObjectType(ps)
                            If obt = PpgGlobalModule.ObjectTypeKeys.室外機 Then '2線式で室外機に直結の場合
                                Dim fou As Lorvolin.FixedDataObjects.FixedOutdoorUnit = Nothing
                                ' The route-based lookup runs first. Only when it yields Nothing
                                ' is the outdoor unit at the bottom of the switch's wiring used.
                                If True Then '後分岐より手前を探す
                                    '複数の室外機を順にトレースしたルートに電源スイッチが接続されていないかをチェックする
                                    fou = GetOutdoorUnitConectedToPowerSwitch(ps)
                                End If
                                If fou Is Nothing Then
                                    Dim ou As Lorvolin.DocumentObjects.OutdoorUnit = Connection.GetPowerSupplyWiringBottomConnectedOutdoorUnit(ps)
                                    If Not ou Is Nothing Then
                                        fou = ou.Master
                                    End If
                                End If

                                ' Texts are copied only when both sizes are non-empty. A master
                                ' with only one size leaves both texts blank, which triggers the
                                ' table fallback.
                                If Not fou Is Nothing AndAlso (fou.PowerSwitchSizeText.Length > 0 And fou.ELBSizeText.Length > 0) Then
                                    ps.SwitchText = fou.PowerSwitchSizeText
                                    ps.ELBText = fou.ELBSizeText
                                End If

                            Else

                                Select Case GroupKey

                                    Case Lorvolin.PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1_Wマルチ60馬力

                                        ps.SwitchText = "3P100A/f100A"
                                        ps.ELBText = "3P100A/30mA"

                                    Case Lorvolin.PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量 _
                                        , Lorvolin.PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量, Lorvolin.PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量 _
                                        , Lorvolin.PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1大容量, Lorvolin.PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイパワープラス大容量
                                        ' Exactly four outdoor units get the fixed texts
                                        ' "3P100A/f100A" and "3P100A/30mA". Any other count uses
                                        ' the master sizes of the switch's main indoor unit.
                                        If OutdoorUnits.Count() = 4 Then
                                            ps.SwitchText = "3P100A/f100A"
                                            ps.ELBText = "3P100A/30mA"
                                        Else
                                            Dim iu As Lorvolin.DocumentObjects.IndoorUnit = Connection.GetSwitchConnectedMainIndoorUnit(ps)
                                            If Not iu Is Nothing Then
                                                If iu.Master.PowerSwitchSizeText.Length > 0 And iu.Master.ELBSizeText.Length > 0 Then
                                                    ps.SwitchText = iu.Master.PowerSwitchSizeText
                                                    ps.ELBText = iu.Master.ELBSizeText
                                                End If
                                            End If
                                        End If

                                    Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル

                                        ' These groups take sizes from the first indoor unit in
                                        ' the collection, whichever unit the switch actually
                                        ' feeds.
                                        If _indoorUnits.Count > 0 Then
                                            Dim f = _indoorUnits.ItemAt(0).Master
                                            If f.PowerSwitchSizeText.Length > 0 AndAlso f.ELBSizeText.Length > 0 Then
                                                ps.SwitchText = f.PowerSwitchSizeText
                                                ps.ELBText = f.ELBSizeText
                                            End If
                                        End If

                                    Case Else '2線　X　室内機に直結の場合

                                        Dim iu As Lorvolin.DocumentObjects.IndoorUnit = Connection.GetSwitchConnectedMainIndoorUnit(ps)
                                        If Not iu Is Nothing Then
                                            If iu.Master.PowerSwitchSizeText.Length > 0 And iu.Master.ELBSizeText.Length > 0 Then
                                                ps.SwitchText = iu.Master.PowerSwitchSizeText
                                                ps.ELBText = iu.Master.ELBSizeText
                                            End If
                                        End If

                                End Select

                            End If

                            ' Both texts must still be blank for the breaker tables to be used. A
                            ' switch where only one text was set keeps it as is.
                            If ps.SwitchText.Length = 0 And ps.ELBText.Length = 0 Then '電源スイッチとＥＬＢの容量が求まらなかった場合
                                GetSyadankiKaiheikiSize(ps)
                            End If

                        Next

                End Select

            End If

        End Sub

        ''' <summary>
        ''' Collects the outdoor units along the switch's power wiring. One unit gives its master,
        ''' or Nothing if it has none. Several units give the _setOutdoorUnit field, and none gives
        ''' Nothing.
        ''' </summary>
        Public Function GetOutdoorUnitConectedToPowerSwitch(ByVal ps As PowerSwitch) As Lorvolin.FixedDataObjects.FixedOutdoorUnit

            Dim ou As Lorvolin.FixedDataObjects.FixedOutdoorUnit = Nothing
            Dim ols As New List(Of OutdoorUnit)
            Connection.GetPoweryWireConnectedOutdoorUnits(ps, ols)
            If ols.Count() = 1 Then
                If ols(0).Master Is Nothing Then
                Else
                    ou = ols(0).Master
                End If
            ElseIf ols.Count() > 1 Then
                ou = _setOutdoorUnit
            End If
            Return ou

        End Function

        ''' <summary>
        ''' Builds the switch and ELB texts from fixed tables. A breaker row is chosen by the total
        ''' current downstream of the switch, and a column by the largest outdoor unit compressor
        ''' capacity. The leak current then comes from a separate table.
        ''' </summary>
        Private Sub GetSyadankiKaiheikiSize(ByVal ps As Lorvolin.DocumentObjects.PowerSwitch)

            Dim name As String = ""
            Dim SwitchCapa As Double = 0
            Dim ElbCapa As Double = 0

            ps.ELBText = ""
            ps.SwitchText = ""

            ' The phase defaults to 単相 unless the first outgoing item is a PowerWire, whose Type
            ' then decides it. Any type other than 単相 gets the "3P" prefix.
            Dim PowerSupplyWiringTypeID As Lorvolin.PpgGlobalModule.PowerWireTypeKeys = Lorvolin.PpgGlobalModule.PowerWireTypeKeys.単相

            If ps.PWOutItems.Count() > 0 AndAlso TypeOf ps.PWOutItems.Item(0) Is Lorvolin.DocumentObjects.PowerWire Then
                PowerSupplyWiringTypeID = CType(ps.PWOutItems.Item(0), Lorvolin.DocumentObjects.PowerWire).Type()
            End If

            SwitchCapa = Connection.GetBottomConnectedTotalElectricCurrent(ps)

            ElbCapa = 0
            ' ElbCapa stays 0 unless the switch's bottom connects to 室外機. In that case it is the
            ' largest MaxCompressorCapa across all of the system's outdoor units, not only those
            ' this switch feeds.
            If Connection.GetPowerSupplyWiringBottomConnectedObjectType(ps) = Lorvolin.PpgGlobalModule.ObjectTypeKeys.室外機 Then
                For Each OutdoorUnit As Lorvolin.DocumentObjects.OutdoorUnit In _outdoorUnits
                    If OutdoorUnit.Master.MaxCompressorCapa > ElbCapa Then ElbCapa = OutdoorUnit.Master.MaxCompressorCapa
                Next
            End If

            If PowerSupplyWiringTypeID = Lorvolin.PpgGlobalModule.PowerWireTypeKeys.単相 Then
                name = "2P"
            Else
                name = "3P"
            End If

            Dim oFixedPowerSupplyBreaker As Lorvolin.FixedDataObjects.FixedPowerSupplyBreakerCapacity = Nothing

            Dim z1 As Integer = 0
            Dim z2 As Integer = 0
            ' z1 is the first 1-based row whose MaxElectricCurrent is at least SwitchCapa. For
            ' example, rows of 20, 30 and 40 with SwitchCapa 25 give z1 = 2. If no row fits, the
            ' For leaves z1 at Count+1, which is clamped to the last row; oFixedPowerSupplyBreaker
            ' already holds that row.
            For z1 = 1 To Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyBreakerCapacity.Count()
                oFixedPowerSupplyBreaker = Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyBreakerCapacity(z1)
                If oFixedPowerSupplyBreaker.MaxElectricCurrent >= SwitchCapa Then
                    Exit For
                End If
            Next
            If z1 > Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyBreakerCapacity.Count() Then z1 = Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyBreakerCapacity.Count()

            ' z2 is the first entry strictly greater than ElbCapa, and the zero-based column used
            ' is z2-1. For example, capacities 10, 20 and 30 give z2 = 2 (column 1) for ElbCapa
            ' 15. ElbCapa 30 runs past the end, giving z2 = 4 (column 3).
            For z2 = 1 To Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyBreakerCompressorCapacity.Count()
                If Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyBreakerCompressorCapacity(z2) > ElbCapa Then
                    Exit For
                End If
            Next
            ' Steps left while both the switch and ELB capacities in that column are 0, so the
            ' nearest lower column with a value is used.
            Do Until z2 < 1
                If Not oFixedPowerSupplyBreaker.SwitchCapa(z2 - 1) = 0 Or Not oFixedPowerSupplyBreaker.ELBCapa(z2 - 1) = 0 Then
                    Exit Do
                Else
                    z2 -= 1
                End If
            Loop

            ' The ELB figure here comes from the breaker row. For example, prefix "3P" with switch
            ' 30 and ELB 20 gives "3P30A/f20A".
            ps.SwitchText = name & oFixedPowerSupplyBreaker.SwitchCapa(z2 - 1).ToString() & "A/f" & oFixedPowerSupplyBreaker.ELBCapa(z2 - 1).ToString() & "A"

            ' This search uses >= where the one above uses >. For example, ElbCapa 20 against 10,
            ' 20 and 30 gives z2 = 2 here but 3 above. Row z1 from the breaker search is reused to
            ' index the separate PowerSupplyELBCapacity table.
            For z2 = 1 To Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyELBCompressorCapacity.Count()
                If Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyELBCompressorCapacity(z2) >= ElbCapa Then
                    Exit For
                End If
            Next
            Do Until z2 < 1
                If Not Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyELBCapacity(z1).ELBCapa(z2 - 1) = 0 Then
                    Exit Do
                Else
                    z2 -= 1
                End If
            Loop
            ' For example, prefix "2P" with capacity 15 gives "2P15A", and the leak current suffix
            ' is appended next.
            ps.ELBText = name & Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyELBCapacity(z1).ELBCapa(z2 - 1).ToString() & "A"

            Dim z3 As Integer = 0
            ' Leak current comes from the first row whose Capacity is strictly above the chosen
            ' ELB capacity, else the last row, and is appended as "/<n>mA", e.g. "3P30A/30mA".
            For z3 = 1 To Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyELBLeakCurrent.Count()
                If Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyELBLeakCurrent(z3).Capacity > Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyELBCapacity(z1).ELBCapa(z2 - 1) Then
                    Exit For
                End If
            Next
            If z3 > Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyELBLeakCurrent.Count() Then z3 = Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyELBLeakCurrent.Count()
            ps.ELBText &= "/" & Lorvolin.FixedDataObjects.FixedDatas.PowerSupplyELBLeakCurrent(z3).LeakElectricCurrent.ToString() & "mA"

        End Sub

        ''' <summary>
        ''' Picks the indoor unit whose division category has the highest rank in _ranks. Ties go to
        ''' the larger UnitSize, and on equal size the earlier unit wins. Categories missing from
        ''' _ranks are ignored, and Nothing is returned if no unit qualifies. Because maxRank starts
        ''' at 0, a rank-0 unit is chosen only when its UnitSize is above 0 and no higher rank
        ''' exists.
        ''' </summary>
        Public Function GetEtypeMainIndoorUnit() As Lorvolin.DocumentObjects.IndoorUnit

            Dim maxRank As Integer = 0
            Dim maxRankIndoorUnit As Lorvolin.DocumentObjects.IndoorUnit = Nothing
            Dim maxRankKeyUnitSize As Integer = 0

            For Each oIndoorUnit As Lorvolin.DocumentObjects.IndoorUnit In _indoorUnits
                If _ranks.ContainsKey(oIndoorUnit.MasterDivision.CategoryKey) Then
                    Dim categoryRank As Integer = _ranks.Item(oIndoorUnit.MasterDivision.CategoryKey)
                    If categoryRank > maxRank Then
                        maxRank = categoryRank
                        maxRankKeyUnitSize = oIndoorUnit.Master.UnitSize
                        maxRankIndoorUnit = oIndoorUnit
                    ElseIf categoryRank = maxRank AndAlso oIndoorUnit.Master.UnitSize > maxRankKeyUnitSize Then
                        maxRankKeyUnitSize = oIndoorUnit.Master.UnitSize
                        maxRankIndoorUnit = oIndoorUnit
                    End If
                End If
            Next

            Return maxRankIndoorUnit

        End Function

        ''' <summary>
        ''' Each call creates a new CalculationActualCapacity for this system through ObjectCreator.
        ''' It runs that object with the given mode, energy type and optional calcEHP and hands it
        ''' back; nothing is kept here.
        ''' </summary>
        Public Function Calculation(Optional ByVal mode As Lorvolin.PpgGlobalModule.CalculatingExceptionMode = Lorvolin.PpgGlobalModule.CalculatingExceptionMode.None, Optional ByVal type As PpgGlobalModule.EnergyTypes = PpgGlobalModule.EnergyTypes.All, Optional calcEHP As CalculationActualCapacity = Nothing) As DocumentObjects.CalculationActualCapacity

            Dim calc As CalculationActualCapacity = _root.ObjectCreator.CreateCalculationActualCapacity(Me)
            calc.Calculation(mode, type, calcEHP)
            Return calc

        End Function

        ''' <summary>
        ''' The body is empty, so this returns the Double default of 0 unless overridden.
        ''' </summary>
        Public Overridable Function GetRefrigerantAmount(Optional ByVal lessInitialCharge As Boolean = False, Optional ByVal sysNumber As Integer = 0) As Double
        End Function

    End Class

End Namespace

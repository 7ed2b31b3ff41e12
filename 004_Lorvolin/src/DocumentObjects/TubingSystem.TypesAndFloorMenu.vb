' Defines the nested types of TubingSystem and the routines that spread heights along the piping
' graph, reset per-floor state, and drive a floor-selection context menu. The height routines
' follow the first InItem upstream or the OutItems downstream and recurse once per object, writing
' HeightAboveFloor and HeightState as they go. OutdoorUnitPiPeSetting and TopMainTubePiPeSetting
' climb upstream until a Branch ends the walk, and BottomConnectingPiPeSetting pushes one height
' downstream, splitting at each Branch. ResetHeightStates clears the heights and states those
' walks write on every floor page. The floor menu is built lazily on a right click on the floor
' tabs, refilled from _floorList each time it opens, and selects the tab whose Floor key matches
' the clicked item.
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects.EnergySavingGasHeatPumpSys
Imports Belnedex.BaseCollections
Imports Lorvolin.FixedDataObjects

Namespace DocumentObjects

    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)
        ''' <summary>
        ''' These delegate signatures take no parameters, so a handler gets no data with the
        ''' notification.
        ''' </summary>
        Public Delegate Sub ActiveFloorChangedEventHandler()
        Public Delegate Sub ResultChangedEventHandler()
        Public Delegate Sub ErrorListChangedEventHandler()
        Public Enum DirectionType
            InType
            OutType
        End Enum

        ''' <summary>
        ''' Each Decimal amount is paired by name with a String field of the same stem. Because this
        ''' is a Structure, assigning it copies every field.
        ''' </summary>
        Public Structure AddChargeResult
            Public TubeAddCharge As Decimal
            Public OutdoorUnitsAddCharge As Decimal
            Public IndoorUnitsAddCharge As Decimal
            Public StorageUnitsAddCharge As Decimal
            Public SystemAddCharge As Decimal
            Public TotalAddCharge As Decimal
            Public GrandTotalAddCharge As Decimal
            Public TubeAddChargeStr As String
            Public OutdoorUnitsAddChargeStr As String
            Public IndoorUnitsAddChargeStr As String
            Public StorageUnitsAddChargeStr As String
            Public SystemAddChargeStr As String
            Public TotalAddChargeStr As String
            Public GrandTotalAddChargeStr As String
        End Structure

        ''' <summary>
        ''' Private pairing of a drawing point with an untyped object, usable only inside
        ''' TubingSystem.
        ''' </summary>
        Private Structure CreateCustomShape
            Public pin As Belnedex.DrawingObjects.SdoPoint
            Public obj As Object
        End Structure

        ' ************************************************************
        ' Variables
        ' ************************************************************

        ' ************************************************************
        ' for Page management
        ' ************************************************************
        ' ************************************************************
        ' Status, modes and types
        ' ************************************************************

        ' ************************************************************
        ' List of floorObjects object
        ' ************************************************************

        ' ************************************************************
        ' Selected floor object
        ' ************************************************************

        ' ************************************************************
        ' コントロール
        ' ************************************************************

        ' ---- FLOOR選択タブ
        ' ---- FLOOR選択用コンテキストメニュー


        ' ************************************************************
        ' [Method]         :Add outdoor unit pipe settings
        ' [Description]    :
        ' [Referenced Items] :
        ' [Argument]       :[height]:Height above floor (return value)
        ' [Note]           :
        ' ************************************************************
        Private Function OutdoorUnitPiPeSetting(ByVal tb As Tube, ByRef height As Double) As Boolean

            ' This stays False unless the recursion below reaches a Branch.
            Dim isSetting = False
            ' With nothing upstream, the walk ends here and the ByRef height is left as the caller
            ' passed it.
            If tb.InItems.Count = 0 Then Return isSetting
            ' Only the first upstream item is examined. Any other kind, or a chain that does not
            ' lead back to a Tube, ends the walk with False.
            Select Case GetObjectType(tb.InItems.Item(0))
                ' This is the base case. The Branch is only read, and its height becomes the
                ' result for every object written on the way back out of the recursion.
                Case ObjectTypeKeys.分岐菅
                    If tb.InItems.Count > 0 AndAlso TypeOf tb.InItems.Item(0) Is Branch Then
                        Dim br As Branch = CType(tb.InItems.Item(0), Branch)
                        height = br.HeightAboveFloor
                        tb.HeightAboveFloor = height
                        tb.HeightState = HeightStateKeys.Normal
                        isSetting = True
                    End If
                    Exit Select
                ' The UpDown's own input tube is resolved first, so height already holds the
                ' upstream value before the rise is added.
                Case ObjectTypeKeys.[立上り立下がり]
                    Dim ud As UpDown = CType(tb.InItems.Item(0), UpDown)
                    If ud.InItems.Count > 0 AndAlso TypeOf ud.InItems.Item(0) Is Tube Then
                        isSetting = OutdoorUnitPiPeSetting(CType(ud.InItems.Item(0), Tube), height)
                        ' The rise is UpDownHeight scaled by the outdoor-side starting-point
                        ' offset, computed in Decimal. For example, a height of 2.5 with
                        ' UpDownHeight 1.2 and an offset of 1 gives 3.7, and an offset of 0 leaves
                        ' 2.5. If the recursion returned False, the addition still applies to the
                        ' height the caller passed in.
                        height = CDec(height) + ud.UpDownHeight * CDec(GetUpDownStartingPointOffset(StartUnitKeys.室外機, ud))
                        ud.HeightAboveFloor = height
                        ' On this path the fitting itself is marked None and only the tubes are
                        ' marked Normal.
                        ud.HeightState = HeightStateKeys.None
                        tb.HeightAboveFloor = height
                        tb.HeightState = HeightStateKeys.Normal
                    End If
                    Exit Select
                ' A Reducer does not change the height. It takes whatever its input tube resolved
                ' to.
                Case ObjectTypeKeys.レデューサー
                    Dim red As Reducer = CType(tb.InItems.Item(0), Reducer)
                    If red.InItems.Count > 0 AndAlso TypeOf red.InItems.Item(0) Is Tube Then
                        isSetting = OutdoorUnitPiPeSetting(CType(red.InItems.Item(0), Tube), height)
                        red.HeightAboveFloor = height
                        red.HeightState = HeightStateKeys.None
                        tb.HeightAboveFloor = height
                        tb.HeightState = HeightStateKeys.Normal
                    End If
                    Exit Select
                ' A SolenoidValve works like a Reducer: the height passes through unchanged and
                ' the fitting is marked None.
                Case ObjectTypeKeys.電磁弁
                    Dim sv As SolenoidValve = CType(tb.InItems.Item(0), SolenoidValve)
                    If sv.InItems.Count > 0 AndAlso TypeOf sv.InItems.Item(0) Is Tube Then
                        isSetting = OutdoorUnitPiPeSetting(CType(sv.InItems.Item(0), Tube), height)
                        sv.HeightAboveFloor = height
                        sv.HeightState = HeightStateKeys.None
                        tb.HeightAboveFloor = height
                        tb.HeightState = HeightStateKeys.Normal
                    End If
            End Select

            ' The result is True only when a Branch was reached through a chain of the kinds
            ' handled above. The objects along the way are written either way.
            Return isSetting

        End Function

        ' ************************************************************
        ' [Method]         :Add piping to top settings
        ' [Description]    :
        ' [Referenced Items] :
        ' [Argument]       :[heightAboveFloor]:Height above floor
        ' [Note]           :Recursively called sequentially from the outdoor unit
        ' ************************************************************
        Private Sub BottomConnectingPiPeSetting(ByVal startObj As Object, ByVal heightAboveFloor As Double)

            'Add the end of the branch pipe, considering the height
            Select Case GetObjectType(startObj)
                ' A Branch passes the same height to every one of its OutItems. Every other kind
                ' below follows only its first OutItem.
                Case ObjectTypeKeys.分岐菅
                    Dim br As Branch = CType(startObj, Branch)
                    br.HeightAboveFloor = heightAboveFloor
                    br.HeightState = HeightStateKeys.Normal
                    For i = 0 To br.OutItems.Count - 1
                        BottomConnectingPiPeSetting(br.OutItems.Item(i), heightAboveFloor)
                    Next
                ' SolenoidValve, SafetyShutoffValveKit, Tube and Reducer take the height unchanged
                ' and mark themselves Normal.
                Case ObjectTypeKeys.電磁弁
                    Dim soleValve As SolenoidValve = CType(startObj, SolenoidValve)
                    soleValve.HeightAboveFloor = heightAboveFloor
                    soleValve.HeightState = HeightStateKeys.Normal
                    If soleValve.OutItems.Count > 0 Then BottomConnectingPiPeSetting(soleValve.OutItems.Item(0), heightAboveFloor)
                Case ObjectTypeKeys.安全しゃ断弁キット
                    Dim breaker As SafetyShutoffValveKit = CType(startObj, SafetyShutoffValveKit)
                    breaker.HeightAboveFloor = heightAboveFloor
                    breaker.HeightState = HeightStateKeys.Normal
                    If breaker.OutItems.Count > 0 Then BottomConnectingPiPeSetting(breaker.OutItems.Item(0), heightAboveFloor)
                Case ObjectTypeKeys.配管
                    Dim tb As Tube = CType(startObj, Tube)
                    tb.HeightAboveFloor = heightAboveFloor
                    tb.HeightState = HeightStateKeys.Normal
                    If tb.OutItems.Count > 0 Then BottomConnectingPiPeSetting(tb.OutItems.Item(0), heightAboveFloor)
                Case ObjectTypeKeys.レデューサー
                    Dim red As Reducer = CType(startObj, Reducer)
                    red.HeightAboveFloor = heightAboveFloor
                    red.HeightState = HeightStateKeys.Normal
                    If red.OutItems.Count > 0 Then BottomConnectingPiPeSetting(red.OutItems.Item(0), heightAboveFloor)
                ' A Riser ends the walk. A height of 0 counts as unset and is filled in, while a
                ' nonzero height is kept and only compared. For example, a Riser at 3.0 reached
                ' with 2.5 keeps 3.0 and is flagged HeightNoMatch.
                Case ObjectTypeKeys.ライザー
                    Dim riser As Riser = CType(startObj, Riser)
                    If riser.HeightAboveFloor = 0 Then
                        riser.HeightAboveFloor = heightAboveFloor
                        riser.HeightState = HeightStateKeys.Normal
                    ElseIf riser.HeightAboveFloor <> heightAboveFloor Then
                        riser.HeightState = HeightStateKeys.HeightNoMatch
                    Else
                        riser.HeightState = HeightStateKeys.Normal
                    End If
                ' An UpDown adds its full UpDownHeight here, with no starting-point offset. The
                ' raised value goes to the UpDown and to everything after it, so 2.5 with
                ' UpDownHeight 1.0 sends 3.5 downstream. Kinds with no Case end the walk.
                Case ObjectTypeKeys.立上り立下がり
                    Dim ud As UpDown = CType(startObj, UpDown)
                    heightAboveFloor += ud.UpDownHeight
                    ud.HeightAboveFloor = heightAboveFloor
                    ud.HeightState = HeightStateKeys.Normal
                    If ud.OutItems.Count > 0 Then BottomConnectingPiPeSetting(ud.OutItems.Item(0), heightAboveFloor)
            End Select

        End Sub

        ' ************************************************************
        ' [Method]         :Set height for top piping from the indoor side
        ' [Description]    :
        ' [Referenced Items] :
        ' [Argument] StartObj,HightAboutFloor
        ' [Note]           :
        '   
        ' ************************************************************
        Private Function TopMainTubePiPeSetting(ByVal startObj As Object, ByVal heightAboveFloor As Double) As Branch

            ' The walk goes upstream through the first InItem, stamping the given height as
            ' Normal, and returns the first Branch it reaches without changing that Branch.
            Select Case GetObjectType(startObj)
                ' Reaching the outdoor side, a Riser or any unlisted kind returns Nothing, so the
                ' caller gets no Branch even though the objects already passed were written.
                Case ObjectTypeKeys.室外機
                    Return Nothing
                Case ObjectTypeKeys.分岐菅
                    Return CType(startObj, Branch)
                Case ObjectTypeKeys.電磁弁
                    Dim soleValve As SolenoidValve = CType(startObj, SolenoidValve)
                    soleValve.HeightAboveFloor = heightAboveFloor
                    soleValve.HeightState = HeightStateKeys.Normal
                    If soleValve.InItems.Count > 0 Then Return TopMainTubePiPeSetting(soleValve.InItems.Item(0), heightAboveFloor)
                Case ObjectTypeKeys.安全しゃ断弁キット
                    Dim breaker As SafetyShutoffValveKit = CType(startObj, SafetyShutoffValveKit)
                    breaker.HeightAboveFloor = heightAboveFloor
                    breaker.HeightState = HeightStateKeys.Normal
                    If breaker.InItems.Count > 0 Then Return TopMainTubePiPeSetting(breaker.InItems.Item(0), heightAboveFloor)
                Case ObjectTypeKeys.配管
                    Dim tb As Tube = CType(startObj, Tube)
                    tb.HeightAboveFloor = heightAboveFloor
                    tb.HeightState = HeightStateKeys.Normal
                    If tb.InItems.Count > 0 Then Return TopMainTubePiPeSetting(tb.InItems.Item(0), heightAboveFloor)
                Case ObjectTypeKeys.レデューサー
                    Dim red As Reducer = CType(startObj, Reducer)
                    red.HeightAboveFloor = heightAboveFloor
                    red.HeightState = HeightStateKeys.Normal
                    If red.InItems.Count > 0 Then Return TopMainTubePiPeSetting(red.InItems.Item(0), heightAboveFloor)
                Case ObjectTypeKeys.ライザー
                    Return Nothing
                Case ObjectTypeKeys.[立上り立下がり]
                    Dim ud As UpDown = CType(startObj, UpDown)
                    ' This uses the indoor-side starting-point offset. For example, 2.0 with
                    ' UpDownHeight 1.5 and an offset of -1 becomes 0.5 for the UpDown and for
                    ' everything further upstream.
                    heightAboveFloor = CDec(heightAboveFloor) + ud.UpDownHeight * CDec(GetUpDownStartingPointOffset(StartUnitKeys.室内機, ud))
                    ud.HeightAboveFloor = heightAboveFloor
                    ud.HeightState = HeightStateKeys.Normal
                    If ud.InItems.Count > 0 Then Return TopMainTubePiPeSetting(ud.InItems.Item(0), heightAboveFloor)
                Case Else
                    Return Nothing
            End Select

            ' This is reached when a stamped object has no InItems. The walk stops there without
            ' finding a Branch.
            Return Nothing

        End Function


        ' ************************************************************
        ' [Method]         :undo Reset
        ' [Description]    :
        ' [Referenced Items] :
        ' [Argument]       :
        ' [Note]           :Called when the diagram is fully loaded
        ' ************************************************************
        Public Sub ResetUndoBuffer()

            ' 系統図 mode uses only the page in _sdoPage. Otherwise each floor's page has
            ' its own buffer.
            If _drawingMode = DrawingModeKeys.系統図 Then
                _sdoPage.UndoBuffers.Clear()
            Else
                Dim f As Floor
                ' The loop goes through the private _floorList rather than the FloorList property
                ' used by ResetHeightStates.
                For Each f In _floorList.Values
                    ' Recording is switched on only in this branch. In 系統図 mode the
                    ' Enabled setting is left as it is.
                    f.Page.UndoBuffers.Enabled = True
                    ' Clearing after enabling leaves each floor page with an empty history that
                    ' starts at the loaded state.
                    f.Page.UndoBuffers.Clear()
                Next
            End If

        End Sub

        ' ************************************************************
        ' [Method]         :[High ]Setting transition cancel
        ' [Description]    :
        ' [Referenced Items] :
        ' [Argument]       :
        ' [Note]           :
        '   
        ' ************************************************************
        Public Sub ResetHeightStates()

            ' Every shape on every floor page is visited. Shapes with no Tag are skipped, and Tag
            ' kinds not listed below are left untouched.
            For Each f As Floor In FloorList.Values
                For Each sdo In f.Page.Shapes
                    If Not sdo.Tag Is Nothing Then
                        Select Case GetObjectType(sdo.Tag)
                            ' Units go back to Normal but keep their heights. Every other listed
                            ' kind goes to None with its height set to 0.
                            Case ObjectTypeKeys.室外機
                                CType(sdo.Tag, OutdoorUnit).HeightState = HeightStateKeys.Normal
                            Case ObjectTypeKeys.室内機
                                CType(sdo.Tag, IndoorUnit).HeightState = HeightStateKeys.Normal
                            Case ObjectTypeKeys.分岐菅
                                Dim obj As Branch = CType(sdo.Tag, Branch)
                                obj.HeightState = HeightStateKeys.None
                                obj.HeightAboveFloor = 0
                            Case ObjectTypeKeys.配管
                                Dim obj As Tube = CType(sdo.Tag, Tube)
                                obj.HeightState = HeightStateKeys.None
                                obj.HeightAboveFloor = 0
                            Case ObjectTypeKeys.氷蓄熱ユニット
                                Dim obj As IceThermalStorageUnit = CType(sdo.Tag, IceThermalStorageUnit)
                                obj.HeightState = HeightStateKeys.None
                                obj.HeightAboveFloor = 0
                            Case ObjectTypeKeys.[立上り立下がり]
                                Dim obj As UpDown = CType(sdo.Tag, UpDown)
                                obj.HeightState = HeightStateKeys.None
                                obj.HeightAboveFloor = 0
                            ' A Riser keeps its HeightAboveFloor. BottomConnectingPiPeSetting
                            ' treats that nonzero value as fixed and compares against it instead
                            ' of overwriting it.
                            Case ObjectTypeKeys.ライザー
                                Dim obj As Riser = CType(sdo.Tag, Riser)
                                obj.HeightState = HeightStateKeys.None
                            Case ObjectTypeKeys.ヘッダー
                                Dim obj As HeaderJoint = CType(sdo.Tag, HeaderJoint)
                                obj.HeightState = HeightStateKeys.None
                                obj.HeightAboveFloor = 0
                            Case ObjectTypeKeys.電磁弁
                                Dim obj As SolenoidValve = CType(sdo.Tag, SolenoidValve)
                                obj.HeightState = HeightStateKeys.None
                                obj.HeightAboveFloor = 0
                            Case ObjectTypeKeys.安全しゃ断弁キット
                                Dim obj As SafetyShutoffValveKit = CType(sdo.Tag, SafetyShutoffValveKit)
                                obj.HeightState = HeightStateKeys.None
                                obj.HeightAboveFloor = 0
                            Case ObjectTypeKeys.集合電磁弁
                                Dim obj As CompoundSolenoidValve = CType(sdo.Tag, CompoundSolenoidValve)
                                obj.HeightState = HeightStateKeys.None
                                obj.HeightAboveFloor = 0
                            Case ObjectTypeKeys.レデューサー
                                Dim obj As Reducer = CType(sdo.Tag, Reducer)
                                obj.HeightState = HeightStateKeys.None
                                obj.HeightAboveFloor = 0
                        End Select
                    End If
                Next
            Next

        End Sub


        ' ************************************************************
        ' Disposal
        ' ************************************************************
        Public Overrides Sub Dispose()
            ' ---- Release resources
            MyBase.Dispose()

        End Sub

        ' ************************************************************
        ' Show Floor select context menu
        ' ************************************************************
        Private Sub ShowFloorSelectContextMenu(ByVal pt As Point)

            ' The menu is created on first use, and the Opening handler is attached only at
            ' creation, so it is subscribed once.
            If _floorSelectMenu Is Nothing Then
                _floorSelectMenu = New ContextMenuStrip()
                AddHandler _floorSelectMenu.Opening, AddressOf _floorSelectMenu_Opening
            End If
            ' Without an active floor, no menu appears. The point is taken relative to the active
            ' floor page's OwnerContainer.
            If _activeFloor IsNot Nothing Then
                _floorSelectMenu.Show(_activeFloor.Page.OwnerContainer, pt.X, pt.Y)
            End If

        End Sub

        ''' <summary>
        ''' Floors are matched by Key rather than by reference. The first matching tab is selected
        ''' and scrolled into view, and the method returns at once.
        ''' </summary>
        Private Sub FloorSelectMenuClicked(ByVal sender As Object, ByVal e As EventArgs)

            If TypeOf sender Is ToolStripItem Then
                Dim item As ToolStripItem = CType(sender, ToolStripItem)
                If item.Tag IsNot Nothing AndAlso TypeOf item.Tag Is Floor Then
                    Dim fl As Floor = CType(item.Tag, Floor)
                    For Each o As C1.Win.C1Command.C1DockingTabPage In _floorTabControl.TabPages
                        If o.Tag IsNot Nothing AndAlso TypeOf o.Tag Is Floor AndAlso CType(o.Tag, Floor).Key = fl.Key Then
                            _floorTabControl.SelectedTab = o
                            _floorTabControl.ScrollToSelectedTab()
                            Exit Sub
                        End If
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' The items are rebuilt on every opening, so the menu lists the current floors in
        ''' _floorList order. Each new item carries its Floor in Tag and gets its own Click handler.
        ''' </summary>
        Private Sub _floorSelectMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

            _floorSelectMenu.Items.Clear()
            For Each fl As Floor In _floorList.Values
                Dim item As ToolStripItem = _floorSelectMenu.Items.Add(fl.FloorName)
                item.Tag = fl
                AddHandler item.Click, AddressOf FloorSelectMenuClicked
            Next

        End Sub

        ''' <summary>
        ''' Only the right button opens the menu, and the mouse location is passed on unchanged as
        ''' the menu position.
        ''' </summary>
        Private Sub _floorTabControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

            If e.Button = Windows.Forms.MouseButtons.Right Then
                ShowFloorSelectContextMenu(e.Location)
            End If

        End Sub


    End Class

End Namespace

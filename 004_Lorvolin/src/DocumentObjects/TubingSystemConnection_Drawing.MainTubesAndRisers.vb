' Links the tubes of a refrigerant drawing across risers, up-down fittings and branches, and
' traces tube chains back to their source. One helper recursively follows first in-items upstream
' to decide whether an object leads to an ObjectTypeKeys.室外機 item. Two helpers walk across riser
' pairs and up-down fittings, downstream or upstream, by searching the drawing for shapes at tube
' endpoints; they rewire InItems/OutItems and copy the main-tube flags onto each tube they reach.
' Both walks rely on the CheckConnectionTubeCount overloads to reject a fitting that a third tube
' on the same floor already touches. Another walk records the main tube chain, and an override
' wires a tube with no out-items into a branch image at its end point.
Option Strict Off
Option Explicit On

Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects

Namespace DocumentObjects
    Partial Public Class TubingSystemConnection_Drawing
        Inherits TubingSystemConnection

        ''' <summary>
        ''' Returns True when following first in-items upstream from startObj reaches an object of
        ''' type ObjectTypeKeys.室外機. Each object passed through is added to checkedList, so an
        ''' object seen twice ends that path with False. For example, a Tube whose InItems(0) is a
        ''' Branch whose InItems(0) is the 室外機 object recurses twice and returns True, leaving the
        ''' tube and branch in checkedList. Only InItems(0) is followed, so other in-items are never
        ''' explored.
        ''' </summary>
        Public Function GetTopConnectedCheckOutdoorunit(startObj As Object, checkedList As List(Of Object)) As Boolean
            Dim result As Boolean = False
            Dim tb As Tube
            Dim br As Branch
            Dim hb As HeaderJoint
            Dim sv As SolenoidValve
            Dim rs As Reducer
            Dim sk As SafetyShutoffValveKit
            Dim hr As HRBox
            Dim its As IceThermalStorageUnit
            Dim tp As TripleBranch
            Dim rz As Riser
            Dim ud As UpDown
            Dim csv As CompoundSolenoidValve
            Dim ostype = GetObjectType(startObj)
            ' The visited check comes before the type test, so a loop in the in-item links stops
            ' here instead of recursing without end.
            If checkedList.Contains(startObj) Then
                Return False
            End If
            Select Case ostype
                Case ObjectTypeKeys.室外機
                    ' The outdoor-type object is the success end of the walk and is not added to
                    ' checkedList.
                    result = True
                Case ObjectTypeKeys.配管
                    tb = CType(startObj, Tube)
                    ' In this case and the ones like it, the object is marked as visited only when
                    ' there is an upstream item to recurse into; an object with no in-items ends
                    ' the path with False.
                    If tb.InItems.Count > 0 Then
                        checkedList.Add(startObj)
                        result = GetTopConnectedCheckOutdoorunit(tb.InItems(0), checkedList)
                    End If
                Case ObjectTypeKeys.分岐菅
                    br = CType(startObj, Branch)
                    If br.InItems.Count > 0 Then
                        checkedList.Add(startObj)
                        result = GetTopConnectedCheckOutdoorunit(br.InItems(0), checkedList)
                    End If
                Case ObjectTypeKeys.ヘッダー
                    hb = CType(startObj, HeaderJoint)
                    If hb.InItems.Count > 0 Then
                        checkedList.Add(startObj)
                        result = GetTopConnectedCheckOutdoorunit(hb.InItems(0), checkedList)
                    End If
                Case ObjectTypeKeys.電磁弁
                    sv = CType(startObj, SolenoidValve)
                    If sv.InItems.Count > 0 Then
                        checkedList.Add(startObj)
                        result = GetTopConnectedCheckOutdoorunit(sv.InItems(0), checkedList)
                    End If
                Case ObjectTypeKeys.安全しゃ断弁キット
                    sk = CType(startObj, SafetyShutoffValveKit)
                    If sk.InItems.Count > 0 Then
                        checkedList.Add(startObj)
                        result = GetTopConnectedCheckOutdoorunit(sk.InItems(0), checkedList)
                    End If
                Case ObjectTypeKeys.レデューサー
                    rs = CType(startObj, Reducer)
                    If rs.InItems.Count > 0 Then
                        checkedList.Add(startObj)
                        result = GetTopConnectedCheckOutdoorunit(rs.InItems(0), checkedList)
                    End If
                Case ObjectTypeKeys.集合電磁弁
                    csv = CType(startObj, CompoundSolenoidValve)
                    If csv.InItems.Count > 0 Then
                        checkedList.Add(startObj)
                        result = GetTopConnectedCheckOutdoorunit(csv.InItems(0), checkedList)
                    End If
                Case ObjectTypeKeys.HRBox
                    ' An HRBox is passed through only when the root system reports HRBoxSupported;
                    ' otherwise the walk stops here with False.
                    If _tubingSystem.Root.HRBoxSupported Then
                        hr = CType(startObj, HRBox)
                        If hr.InItems.Count > 0 Then
                            checkedList.Add(startObj)
                            result = GetTopConnectedCheckOutdoorunit(hr.InItems(0), checkedList)
                        End If
                    End If
                Case ObjectTypeKeys.氷蓄熱ユニット
                    its = DirectCast(startObj, IceThermalStorageUnit)
                    If its.InItems.Count > 0 Then
                        checkedList.Add(startObj)
                        result = GetTopConnectedCheckOutdoorunit(its.InItems(0), checkedList)
                    End If
                Case ObjectTypeKeys.室内機
                    ' Reaching an ObjectTypeKeys.室内機 object upstream ends the path with False.
                    result = False
                Case ObjectTypeKeys.トリプル
                    tp = DirectCast(startObj, TripleBranch)
                    If tp.InItems.Count > 0 Then
                        checkedList.Add(startObj)
                        result = GetTopConnectedCheckOutdoorunit(tp.InItems(0), checkedList)
                    End If
                Case ObjectTypeKeys.ライザー
                    rz = CType(startObj, Riser)
                    If rz.InItems.Count > 0 Then
                        ' When the riser's upstream item is itself a riser, the walk jumps to
                        ' ConnectedRiser and continues from that riser's first in-item, so the
                        ' pair is crossed in one step.
                        If TypeOf rz.InItems(0) Is Riser Then
                            rz = rz.ConnectedRiser
                        End If
                        If rz.InItems.Count > 0 Then
                            ' The riser passed in is recorded in checkedList, not the connected
                            ' riser whose in-item is followed.
                            checkedList.Add(startObj)
                            result = GetTopConnectedCheckOutdoorunit(rz.InItems(0), checkedList)
                        End If
                    End If
                Case ObjectTypeKeys.立上り立下がり
                    ud = CType(startObj, UpDown)
                    If ud.InItems.Count > 0 Then
                        checkedList.Add(startObj)
                        result = GetTopConnectedCheckOutdoorunit(ud.InItems(0), checkedList)
                    End If
            End Select
            ' Object types that no case matches leave result at False.
            Return result
        End Function

        ''' <summary>
        ''' Looks only at risers whose GenerateGroupKey equals groupKey and whose State is not
        ''' RiserStateKeys.中間階. For each such riser it checks whether it is the open end of a riser
        ''' pair, then looks for a refrigerant tubing polyline at that riser's pin on the active
        ''' floor's page.
        ''' </summary>
        Protected Sub RefreshGroupKeyConnection(groupKey As Integer)
            For Each ri As Riser In _tubingSystem.Risers
                If ri.GenerateGroupKey <> groupKey OrElse ri.State = RiserStateKeys.中間階 Then
                    Continue For
                End If
                ' A riser counts as a head when one side is linked to another riser and the other
                ' side has no items. Either its first in-item is a riser and it has no out-items,
                ' or its first out-item is a riser and it has no in-items.
                Dim isHead As Boolean
                If ri.InItems.Count > 0 AndAlso TypeOf ri.InItems(0) Is Riser Then
                    If ri.OutItems.Count = 0 Then
                        isHead = True
                    End If
                ElseIf ri.OutItems.Count > 0 AndAlso TypeOf ri.OutItems(0) Is Riser Then
                    If ri.InItems.Count = 0 Then
                        isHead = True
                    End If
                End If
                If Not isHead Then
                    Continue For
                End If

                ' Searches the active floor's page, which is not the riser's own floor page, for a
                ' polyline shape at the riser's pin on the refrigerant tubing layer.
                Dim sdoShape As SdoShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(_tubingSystem.ActiveFloor.Page, DirectCast(ri.Shape, SdoShape).Pin, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.ポリライン)

                If sdoShape IsNot Nothing Then
                    If sdoShape.Tag IsNot Nothing AndAlso
                        TypeOf sdoShape.Tag Is Tube Then
                        Dim targetTube As Tube = CType(sdoShape.Tag, Tube)
                        Dim connectPt As SdoShape = targetTube.Shape
                        If targetTube.Shape.Vertexes.Item(0).Equals(ri.Shape.Pin) Then
                        ElseIf targetTube.Shape.Vertexes.Item(targetTube.Shape.Vertexes.Count - 1).Equals(ri.Shape.Pin) Then
                        End If
                    End If
                End If
            Next
        End Sub

#Region "GetConnectedTubes"

        ''' <summary>
        ''' Walks downstream from tube's nextPoint end across risers and up-down fittings, linking
        ''' tube, fitting and the next tube through OutItems/InItems. Each pass moves tube, page and
        ''' nextPoint (all ByRef) to the tube past the fitting, so the caller gets the last tube
        ''' reached. It returns True when the walk ends at a point with no accessory. It returns
        ''' False on a RiserStateKeys.中間階 riser, on a failed connection-count check, or when no next
        ''' tube is found past a fitting. Links made on earlier passes stay in place after a False
        ''' return.
        ''' </summary>
        Private Function SetRiserToDownstream(ByVal sdoWrapper As PPGDSSdoWrapper, ByRef tube As Tube, ByRef page As SdoPage, ByRef nextPoint As SdoPoint) As Boolean

            Dim result As Boolean = False
            Dim loop_flg As Boolean = False
            Do
                loop_flg = False
                ' result is reset on every pass, so only the last pass decides the return value.
                result = False
                ' Finds the accessory group shape at the current free end. Its TopMost parent
                ' carries the Riser or UpDown in its Tag.
                Dim accessoriesShape As SdoShape = sdoWrapper.SearchSdoShapeEx(page, nextPoint, ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                If accessoriesShape IsNot Nothing Then
                    Dim accessoriesParent As SdoShape = accessoriesShape.TopMost
                    If accessoriesParent IsNot Nothing Then
                        If TypeOf accessoriesParent.Tag Is Riser Then
                            Dim connectedRiser As Riser = CType(accessoriesParent.Tag, Riser)
                            ' A riser in RiserStateKeys.中間階 state stops the walk with False before
                            ' any link is changed.
                            If connectedRiser.State = RiserStateKeys.中間階 Then
                                Return False
                            Else
                                ' The riser is rejected when another tube on this tube's floor
                                ' already ends on it, so a riser end keeps a single tube per
                                ' floor.
                                If CheckConnectionTubeCount(sdoWrapper, tube, connectedRiser) = False Then
                                    Return False
                                End If
                                '-- Connect Riser
                                tube.OutItems.Clear()
                                connectedRiser.InItems.Clear()
                                tube.OutItems.Add(connectedRiser)
                                connectedRiser.InItems.Add(tube)
                                ' After tube→riser is linked with previous links replaced, the
                                ' walk crosses to ConnectedRiser and links connectedRiser→ri.
                                ' Without a connected riser the pass ends and the method returns
                                ' False.
                                Dim ri As Riser = connectedRiser.ConnectedRiser
                                If ri IsNot Nothing Then
                                    connectedRiser.OutItems.Clear()
                                    ri.InItems.Clear()
                                    connectedRiser.OutItems.Add(ri)
                                    ri.InItems.Add(connectedRiser)
                                    Dim ris As SdoShape = ri.Shape
                                    If ris IsNot Nothing Then
                                        ' Looks on the connected riser's own floor page for the
                                        ' tubing polyline that touches its pin; that tube
                                        ' continues the line past the riser pair.
                                        Dim sdoShape As SdoShape = sdoWrapper.SearchSdoPolylineShapeByVertex(ri.Floor.Page, ris.Pin, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                                        If sdoShape IsNot Nothing Then
                                            If TypeOf sdoShape.Tag Is Tube Then
                                                Dim nextTube As Tube = CType(sdoShape.Tag, Tube)
                                                If CheckConnectionTubeCount(sdoWrapper, nextTube, ri) = False Then
                                                    Return False
                                                End If
                                                ri.OutItems.Clear()
                                                nextTube.InItems.Clear()
                                                ri.OutItems.Add(nextTube)
                                                nextTube.InItems.Add(ri)
                                                ' The continuing tube takes on the main-tube,
                                                ' ice-storage and outdoor-unit flags of the tube the
                                                ' walk came from, so these flags spread along the
                                                ' whole chain.
                                                nextTube.IsMainTube = tube.IsMainTube
                                                nextTube.IsConnectIceThermalStorageUnit = tube.IsConnectIceThermalStorageUnit
                                                nextTube.IsConnectOutdoorUnit = tube.IsConnectOutdoorUnit
                                                ' The next search point is the polyline's other end.
                                                ' For vertices [A, B, C], if A is identical to the
                                                ' riser pin the walk continues from C; otherwise it
                                                ' continues from A.
                                                If sdoShape.Vertexes.Item(0).Identical(ri.Shape.Pin) Then
                                                    nextPoint = sdoShape.Vertexes.Item(sdoShape.Vertexes.Count - 1)
                                                Else
                                                    nextPoint = sdoShape.Vertexes.Item(0)
                                                End If
                                                tube = CType(sdoShape.Tag, Tube)
                                                ' The page switches to the new tube's floor page
                                                ' because the connected riser can sit on another
                                                ' page.
                                                page = tube.Floor.Page
                                                result = True
                                                loop_flg = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf TypeOf accessoriesParent.Tag Is UpDown Then
                            ' An up-down fitting joins two tubes at one pin on the same page, so
                            ' no paired object is crossed here.
                            Dim connectedUpDown As UpDown = CType(accessoriesParent.Tag, UpDown)
                            tube.OutItems.Clear()
                            connectedUpDown.InItems.Clear()
                            tube.OutItems.Add(connectedUpDown)
                            connectedUpDown.InItems.Add(tube)
                            ' The list argument holds only the current tube, which is now the
                            ' fitting's sole in-item, while the search looks for the polyline at
                            ' the fitting's pin.
                            Dim next_sdoShape As SdoShape = sdoWrapper.SearchSdoPolylineShapeByVertex(page, connectedUpDown.Shape.Pin, ReservedLayerKeys.RefrigerantTubing, Nothing, connectedUpDown.InItems)
                            If next_sdoShape IsNot Nothing Then
                                If TypeOf next_sdoShape.Tag Is Tube Then
                                    Dim next_tube As Tube = CType(next_sdoShape.Tag, Tube)
                                    ' If a third tube on the same floor also ends on the fitting,
                                    ' the tube↔fitting links just made are removed before
                                    ' returning False.
                                    If CheckConnectionTubeCount(sdoWrapper, next_tube, tube, connectedUpDown) = False Then
                                        tube.OutItems.Clear()
                                        connectedUpDown.InItems.Clear()
                                        Return False
                                    End If
                                    connectedUpDown.OutItems.Clear()
                                    next_tube.InItems.Clear()
                                    connectedUpDown.OutItems.Add(next_tube)
                                    next_tube.InItems.Add(connectedUpDown)
                                    next_tube.IsMainTube = tube.IsMainTube
                                    next_tube.IsConnectIceThermalStorageUnit = tube.IsConnectIceThermalStorageUnit
                                    next_tube.IsConnectOutdoorUnit = tube.IsConnectOutdoorUnit
                                    If next_sdoShape.Vertexes.Item(0).Identical(connectedUpDown.Shape.Pin) Then
                                        nextPoint = next_sdoShape.Vertexes.Item(next_sdoShape.Vertexes.Count - 1)
                                    Else
                                        nextPoint = next_sdoShape.Vertexes.Item(0)
                                    End If
                                    ' page is not reassigned here, since the next tube is searched
                                    ' on the same page as the fitting.
                                    tube = CType(next_sdoShape.Tag, Tube)
                                    result = True
                                    loop_flg = True
                                End If
                            End If
                        End If
                    End If
                Else
                    ' No accessory at the free end means the chain ends in open tubing, which is
                    ' the normal success end of the walk.
                    result = True
                End If
            Loop While loop_flg

            Return result
        End Function

        ''' <summary>
        ''' Mirrors SetRiserToDownstream with the link direction reversed: each fitting becomes the
        ''' tube's in-item and the tube past it becomes the fitting's in-item. There is one extra
        ''' stop: when the far end of the tube past a fitting lies on an indoor unit image, that
        ''' tube is not linked and the walk ends with True. tube, page and nextPoint then still
        ''' describe the last tube that was linked.
        ''' </summary>
        Private Function SetRiserToUpstream(ByVal sdoWrapper As PPGDSSdoWrapper, ByRef tube As Tube, ByRef page As SdoPage, ByRef nextPoint As SdoPoint) As Boolean

            Dim result As Boolean = False
            Dim loop_flg As Boolean = False
            Do
                loop_flg = False
                result = False
                ' ''connect Riser or up down
                Dim accessoriesShape As SdoShape = sdoWrapper.SearchSdoShapeEx(page, nextPoint, ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                If accessoriesShape IsNot Nothing Then
                    Dim accessoriesParent As SdoShape = accessoriesShape.TopMost
                    If accessoriesParent IsNot Nothing Then
                        If TypeOf accessoriesParent.Tag Is Riser Then
                            Dim connectedRiser As Riser = CType(accessoriesParent.Tag, Riser)
                            ' RiserStateKeys.中間階 risers end the walk with False before any link is
                            ' changed, as in the downstream walk.
                            If connectedRiser.State = RiserStateKeys.中間階 Then
                                Return False
                            Else
                                If CheckConnectionTubeCount(sdoWrapper, tube, connectedRiser) = False Then
                                    Return False
                                End If
                                'connect Riser
                                tube.InItems.Clear()
                                ' The tube's in-items and the riser's out-items are replaced, so
                                ' the riser becomes this tube's only upstream item.
                                connectedRiser.OutItems.Clear()
                                tube.InItems.Add(connectedRiser)
                                connectedRiser.OutItems.Add(tube)
                                Dim ri As Riser = connectedRiser.ConnectedRiser
                                If ri IsNot Nothing Then
                                    ' The riser pair is linked upstream: the connected riser ri
                                    ' becomes connectedRiser's in-item.
                                    connectedRiser.InItems.Clear()
                                    ri.OutItems.Clear()
                                    connectedRiser.InItems.Add(ri)
                                    ri.OutItems.Add(connectedRiser)
                                    Dim ris As SdoShape = ri.Shape
                                    If ris IsNot Nothing Then
                                        Dim sdoShape As SdoShape = sdoWrapper.SearchSdoPolylineShapeByVertex(ri.Floor.Page, ris.Pin, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing)
                                        If sdoShape IsNot Nothing AndAlso TypeOf sdoShape.Tag Is Tube Then
                                            Dim nextTube As Tube = CType(sdoShape.Tag, Tube)
                                            If CheckConnectionTubeCount(sdoWrapper, nextTube, ri) = False Then
                                                Return False
                                            End If
                                            Dim nextTube_pt As SdoPoint
                                            ' nextTube_pt is the far end of the tube past the
                                            ' riser pair, found the same way as in the downstream
                                            ' walk.
                                            If sdoShape.Vertexes.Item(0).Identical(ri.Shape.Pin) Then
                                                nextTube_pt = sdoShape.Vertexes.Item(sdoShape.Vertexes.Count - 1)
                                            Else
                                                nextTube_pt = sdoShape.Vertexes.Item(0)
                                            End If
                                            ' An image on the unit layer at that far end, tagged
                                            ' IndoorUnit, marks the tube as leading into an indoor
                                            ' unit rather than further upstream.
                                            Dim targetShape As SdoShape = sdoWrapper.SearchSdoShapeEx(ri.Floor.Page, nextTube_pt, ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                            If targetShape IsNot Nothing AndAlso
                                             TypeOf targetShape.Tag Is IndoorUnit Then
                                                ' The walk stops with True, and nextTube is left
                                                ' unlinked to ri.
                                                result = True
                                            Else
                                                ' Otherwise the tube past the riser pair becomes
                                                ' ri's in-item. The walk then moves onto it,
                                                ' switching page to that tube's floor.
                                                ri.InItems.Clear()
                                                nextTube.OutItems.Clear()
                                                ri.InItems.Add(nextTube)
                                                nextTube.OutItems.Add(ri)
                                                nextTube.IsMainTube = tube.IsMainTube
                                                nextTube.IsConnectIceThermalStorageUnit = tube.IsConnectIceThermalStorageUnit
                                                nextTube.IsConnectOutdoorUnit = tube.IsConnectOutdoorUnit
                                                nextPoint = nextTube_pt
                                                tube = CType(sdoShape.Tag, Tube)
                                                page = tube.Floor.Page
                                                result = True
                                                loop_flg = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf TypeOf accessoriesParent.Tag Is UpDown Then
                            Dim connectedUpDown As UpDown = CType(accessoriesParent.Tag, UpDown)

                            tube.InItems.Clear()
                            connectedUpDown.OutItems.Clear()
                            tube.InItems.Add(connectedUpDown)
                            connectedUpDown.OutItems.Add(tube)
                            ' The list argument holds only the current tube, now the fitting's
                            ' sole out-item, for the polyline search at the fitting's pin.
                            Dim next_sdoShape As SdoShape = sdoWrapper.SearchSdoPolylineShapeByVertex(page, connectedUpDown.Shape.Pin, ReservedLayerKeys.RefrigerantTubing, Nothing, connectedUpDown.OutItems)
                            If next_sdoShape IsNot Nothing Then
                                If TypeOf next_sdoShape.Tag Is Tube Then
                                    Dim next_tube As Tube = CType(next_sdoShape.Tag, Tube)
                                    ' On a failed count check the tube↔fitting links made above
                                    ' are removed, leaving both as they were before this step.
                                    If CheckConnectionTubeCount(sdoWrapper, next_tube, tube, connectedUpDown) = False Then
                                        tube.InItems.Clear()
                                        connectedUpDown.OutItems.Clear()
                                        Return False
                                    End If
                                    Dim next_pt As SdoPoint
                                    If next_sdoShape.Vertexes.Item(0).Identical(connectedUpDown.Shape.Pin) Then
                                        next_pt = next_sdoShape.Vertexes.Item(next_sdoShape.Vertexes.Count - 1)
                                    Else
                                        next_pt = next_sdoShape.Vertexes.Item(0)
                                    End If

                                    ' As with risers, a tube past the fitting that ends on an
                                    ' indoor unit image stops the walk with True and is not
                                    ' linked.
                                    Dim targetShape As SdoShape = sdoWrapper.SearchSdoShapeEx(page, next_pt, ReservedLayerKeys.Unit, SdoShapeTypes.イメージ, Nothing)
                                    If targetShape IsNot Nothing AndAlso
                                        TypeOf targetShape.Tag Is IndoorUnit Then
                                        result = True
                                    Else
                                        ' The tube past the fitting becomes its in-item and
                                        ' inherits the current tube's flags. page stays the same
                                        ' because up-down fittings connect tubes on one page.
                                        connectedUpDown.InItems.Clear()
                                        next_tube.OutItems.Clear()
                                        connectedUpDown.InItems.Add(next_tube)
                                        next_tube.OutItems.Add(connectedUpDown)
                                        next_tube.IsMainTube = tube.IsMainTube
                                        next_tube.IsConnectIceThermalStorageUnit = tube.IsConnectIceThermalStorageUnit
                                        next_tube.IsConnectOutdoorUnit = tube.IsConnectOutdoorUnit
                                        nextPoint = next_pt
                                        tube = CType(next_sdoShape.Tag, Tube)
                                        result = True
                                        loop_flg = True
                                    End If
                                End If
                            End If

                        End If
                    End If
                Else
                    ' No accessory at the free end ends the walk with True.
                    result = True
                End If
            Loop While loop_flg

            Return result

        End Function

        ''' <summary>
        ''' Clears the tubing system's main tubes, then starts from tube and follows it through
        ''' risers and up-down fittings, assigning each tube reached to _tubingSystem.MainTube. It
        ''' changes no InItems/OutItems links; it only searches shapes. The walk ends when a tube's
        ''' far end has no Riser or UpDown accessory, or when the next tube cannot be found.
        ''' </summary>
        Private Sub SetMainTubes(ByVal sdoWrapper As PPGDSSdoWrapper, ByVal tube As Tube)

            _tubingSystem.MainTubesClear()

            Dim loop_flg As Boolean
            Dim accessoriesShape As SdoShape = Nothing
            Dim accessoriesParent As SdoShape = Nothing
            Dim targetObject As Object = Nothing

            ' The first fitting is looked for at the tube's first vertex, then at its last vertex,
            ' so the walk can begin from either end.
            accessoriesShape = sdoWrapper.SearchSdoShapeEx(tube.Floor.Page, tube.Shape.Vertexes.Item(0), ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
            If accessoriesShape IsNot Nothing Then
                accessoriesParent = accessoriesShape.TopMost
                If accessoriesParent IsNot Nothing Then
                    If TypeOf accessoriesParent.Tag Is Riser OrElse TypeOf accessoriesParent.Tag Is UpDown Then
                        targetObject = accessoriesParent.Tag
                    End If
                End If
            End If
            If targetObject Is Nothing Then
                accessoriesShape = sdoWrapper.SearchSdoShapeEx(tube.Floor.Page, tube.Shape.Vertexes.Item(tube.Shape.Vertexes.Count - 1), ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                If accessoriesShape IsNot Nothing Then
                    accessoriesParent = accessoriesShape.TopMost
                    If accessoriesParent IsNot Nothing Then
                        If TypeOf accessoriesParent.Tag Is Riser OrElse TypeOf accessoriesParent.Tag Is UpDown Then
                            targetObject = accessoriesParent.Tag
                        End If
                    End If
                End If
            End If

            If targetObject Is Nothing Then
                _tubingSystem.MainTube = tube
            Else
                ' MainTube is assigned the starting tube in both branches, before any fitting is
                ' followed.
                _tubingSystem.MainTube = tube
                Do
                    loop_flg = False
                    If TypeOf targetObject Is Riser Then
                        Dim connectedRiser As Riser = CType(targetObject, Riser)
                        ' For a riser the walk crosses to ConnectedRiser and takes the tubing
                        ' polyline at that riser's pin on its own floor page. A missing connected
                        ' riser ends the loop.
                        Dim nextRiser As Riser = connectedRiser.ConnectedRiser
                        Dim nextRiser_shape As SdoShape = If(nextRiser Is Nothing, Nothing, sdoWrapper.SearchSdoPolylineShapeByVertex(nextRiser.Floor.Page, nextRiser.Shape.Pin, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing))
                        If nextRiser_shape IsNot Nothing Then
                            If TypeOf nextRiser_shape.Tag Is Tube Then
                                tube = CType(nextRiser_shape.Tag, Tube)
                                _tubingSystem.MainTube = tube
                                Dim nextTube_pt As SdoPoint
                                ' The far end of the new tube is the vertex that is not identical
                                ' to the riser pin; the next fitting is searched for there.
                                If nextRiser_shape.Vertexes.Item(0).Identical(nextRiser.Shape.Pin) Then
                                    nextTube_pt = nextRiser_shape.Vertexes.Item(nextRiser_shape.Vertexes.Count - 1)
                                Else
                                    nextTube_pt = nextRiser_shape.Vertexes.Item(0)
                                End If
                                accessoriesShape = sdoWrapper.SearchSdoShapeEx(tube.Floor.Page, nextTube_pt, ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                                If accessoriesShape IsNot Nothing Then
                                    accessoriesParent = accessoriesShape.TopMost
                                    If accessoriesParent IsNot Nothing Then
                                        If TypeOf accessoriesParent.Tag Is Riser OrElse TypeOf accessoriesParent.Tag Is UpDown Then
                                            targetObject = accessoriesParent.Tag
                                            loop_flg = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    ElseIf TypeOf targetObject Is UpDown Then
                        Dim connectedUpDown As UpDown = CType(targetObject, UpDown)
                        Dim arr_tbs As New ArrayList
                        arr_tbs.Add(tube)
                        ' For an up-down fitting, the search at its pin on its own page passes a
                        ' list holding only the current tube.
                        Dim nextUpDown_shape As SdoShape = sdoWrapper.SearchSdoPolylineShapeByVertex(connectedUpDown.Floor.Page, connectedUpDown.Shape.Pin, ReservedLayerKeys.RefrigerantTubing, Nothing, arr_tbs)
                        If nextUpDown_shape IsNot Nothing Then
                            If TypeOf nextUpDown_shape.Tag Is Tube Then
                                tube = CType(nextUpDown_shape.Tag, Tube)
                                _tubingSystem.MainTube = tube
                                Dim nextTube_pt As SdoPoint
                                If nextUpDown_shape.Vertexes.Item(0).Identical(connectedUpDown.Shape.Pin) Then
                                    nextTube_pt = nextUpDown_shape.Vertexes.Item(nextUpDown_shape.Vertexes.Count - 1)
                                Else
                                    nextTube_pt = nextUpDown_shape.Vertexes.Item(0)
                                End If
                                accessoriesShape = sdoWrapper.SearchSdoShapeEx(tube.Floor.Page, nextTube_pt, ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                                If accessoriesShape IsNot Nothing Then
                                    accessoriesParent = accessoriesShape.TopMost
                                    If accessoriesParent IsNot Nothing Then
                                        If TypeOf accessoriesParent.Tag Is Riser OrElse TypeOf accessoriesParent.Tag Is UpDown Then
                                            targetObject = accessoriesParent.Tag
                                            loop_flg = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Loop While loop_flg = True
            End If

        End Sub

        ''' <summary>
        ''' Returns False if any tube other than targetTb, on the same floor, has either end vertex
        ''' on an accessories group whose TopMost shape is targetRi.Shape. It returns True when no
        ''' such tube exists, including when the system has no tubes. For example, with T1 and T2
        ''' both ending on riser R on one floor, checking T1 against R returns False.
        ''' </summary>
        Private Function CheckConnectionTubeCount(ByVal sdoWrapper As PPGDSSdoWrapper, ByVal targetTb As Tube, ByVal targetRi As Riser) As Boolean

            Dim accessoriesShape As SdoShape = Nothing
            For Each tb As Tube In _tubingSystem.Tubes
                If targetTb IsNot tb Then
                    ' Only tubes on targetTb's floor are compared, so tubes at the connected riser
                    ' on another floor are not counted.
                    If targetTb.Floor Is tb.Floor Then
                        accessoriesShape = sdoWrapper.SearchSdoShapeEx(tb.Floor.Page, tb.Shape.Vertexes.Item(0), ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                        If accessoriesShape IsNot Nothing Then
                            ' The match is by reference on the TopMost shape, so a tube ending on
                            ' a different riser at the same spot does not count.
                            If accessoriesShape.TopMost Is targetRi.Shape Then
                                Return False
                            End If
                        End If
                        accessoriesShape = sdoWrapper.SearchSdoShapeEx(tb.Floor.Page, tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1), ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                        If accessoriesShape IsNot Nothing Then
                            If accessoriesShape.TopMost Is targetRi.Shape Then
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Same test for an up-down fitting, but the two tubes on either side of it, targetTb1 and
        ''' targetTb2, are both left out. The result is False only when a third tube on targetTb1's
        ''' floor ends on the fitting's shape.
        ''' </summary>
        Private Function CheckConnectionTubeCount(ByVal sdoWrapper As PPGDSSdoWrapper, ByVal targetTb1 As Tube, ByVal targetTb2 As Tube, ByVal targetUd As UpDown) As Boolean

            Dim accessoriesShape As SdoShape = Nothing
            For Each tb As Tube In _tubingSystem.Tubes
                If targetTb1 IsNot tb AndAlso targetTb2 IsNot tb Then
                    If targetTb1.Floor Is tb.Floor Then
                        accessoriesShape = sdoWrapper.SearchSdoShapeEx(tb.Floor.Page, tb.Shape.Vertexes.Item(0), ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                        If accessoriesShape IsNot Nothing Then
                            If accessoriesShape.TopMost Is targetUd.Shape Then
                                Return False
                            End If
                        End If
                        accessoriesShape = sdoWrapper.SearchSdoShapeEx(tb.Floor.Page, tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1), ReservedLayerKeys.Accessories, SdoShapeTypes.グループ, Nothing)
                        If accessoriesShape IsNot Nothing Then
                            If accessoriesShape.TopMost Is targetUd.Shape Then
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' When tb has no out-items and a Branch image lies at pt, it makes tb the branch's input.
        ''' Any branch that already has an input is left untouched. It then adds every other tube
        ''' with an end at pt to the branch's out-items and recurses into each one from its far end,
        ''' so a chain of branches is wired in one call. True is returned only when this call set
        ''' the branch's input; the recursive results are ignored.
        ''' </summary>
        Protected Overrides Function CorrectTubeConnectedState(tb As Tube, pt As SdoPoint) As Boolean
            Dim result As Boolean = False
            Dim page As SdoPage = tb.Floor.Page
            ' A tube that already has out-items is left as is and the call returns False, which
            ' also ends the recursion along that tube.
            If tb.OutItems.Count = 0 Then
                '出力品目が存在しない場合
                Dim targetBranch As Branch = Nothing

                ' The branch is found by searching for an image shape at pt on the branch layer.
                Dim sdoShape As SdoShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(page, pt, ReservedLayerKeys.Branch, SdoShapeTypes.イメージ)
                If sdoShape IsNot Nothing Then
                    If TypeOf sdoShape.Tag Is Branch Then
                        targetBranch = CType(sdoShape.Tag, Branch)
                    End If
                End If
                If targetBranch IsNot Nothing Then
                    '分岐管に関する接続情報
                    If targetBranch.InItems.Count = 0 Then
                        '入力品目が存在しない場合
                        targetBranch.InItems.Add(tb)
                        ' result becomes True as soon as tb is set as the branch's input, whatever
                        ' happens to the other tubes below.
                        result = True
                        If tb.OutItems.Contains(targetBranch) = False Then
                            tb.OutItems.Add(targetBranch)
                        End If
                        Dim outItemPoinnt As Integer
                        ' Each other tube touching pt becomes a branch outlet. outItemPoinnt is
                        ' the index of that tube's far vertex, or -1 when neither end matches pt.
                        For Each t As Tube In _tubingSystem.Tubes
                            If t IsNot tb Then
                                outItemPoinnt = -1
                                ' Example: for a tube with vertices [P0, P1, P2, P3] and P0 equal
                                ' to pt, outItemPoinnt is 3, so the recursion continues from P3.
                                ' If P3 equals pt instead, it continues from P0.
                                If t.Shape.Vertexes.Item(0).Equals(pt) Then
                                    outItemPoinnt = t.Shape.Vertexes.Count - 1
                                ElseIf t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).Equals(pt) Then
                                    outItemPoinnt = 0
                                End If
                                If outItemPoinnt <> -1 Then
                                    If targetBranch.OutItems.Contains(t) = False Then
                                        targetBranch.OutItems.Add(t)
                                        ' The branch is set as the tube's in-item only when the
                                        ' tube has none, so an existing upstream link is kept.
                                        If t.InItems.Count = 0 Then
                                            t.InItems.Add(targetBranch)
                                        End If
                                    End If
                                    ' The recursion runs even for tubes that were already outlets.
                                    ' It does nothing unless that tube has no out-items and a
                                    ' branch without an input lies at its far end.
                                    CorrectTubeConnectedState(t, t.Shape.Vertexes.Item(outItemPoinnt))
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            Return result
        End Function

#End Region

    End Class
End Namespace

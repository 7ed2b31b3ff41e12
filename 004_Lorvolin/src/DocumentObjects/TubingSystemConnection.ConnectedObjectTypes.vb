' Walks the connection graph of tubing-drawing objects to find out whether an object of a given
' kind lies downstream or upstream of a start object. The two bottom-search overloads recurse
' through the outgoing items of pass-through objects and fan out over every output of branches and
' headers. For compound solenoid valves and HR boxes they cross the unit by searching the drawing
' page for the refrigerant-tubing polyline at the opposite function point. The top search instead
' recurses through incoming items and can hand the matching object back through a ByRef argument.
' All three classify each node with Ppg.GetObjectType and use the class's _root and _tubingSystem
' fields for the page search and the HR box support flag.
Imports Ppg = Lorvolin.PpgGlobalModule

Namespace DocumentObjects
Partial Public Class TubingSystemConnection

    ''' <summary>
    ''' Depth-first search downstream from startObj that returns True as soon as any reachable
    ''' object's type key equals objectType. startObj itself counts, so a start object of the
    ''' requested kind returns True at once. Example: a tube leads to a branch whose outputs are a
    ''' tube to an indoor unit and a tube to a header. Searched for the header key, the first output
    ''' ends at the indoor unit with False, and the second output reaches the header and returns
    ''' True.
    ''' </summary>
    Public Function GetBottomConnectedObjectType(ByVal startObj As Object, _
                                                 ByVal objectType As Ppg.ObjectTypeKeys) As Boolean
        ' The type key is computed once and tested against the cases in order, so Case objectType
        ' wins over every traversal case below. If the requested key is the HR box key, a start HR
        ' box matches even when HRBoxSupported is False. Likewise an indoor unit matches before
        ' the Return False case near the end.
        Select Case Ppg.GetObjectType(startObj)
            ' A match anywhere in the recursion propagates straight up, because every caller
            ' returns True as soon as a recursive call does.
            Case objectType
                Return True

            ' Single-path objects follow only their first outgoing item, so any further entries in
            ' a tube's OutItems are never searched.
            Case Ppg.ObjectTypeKeys.配管
                Dim tubeObj As Tube = CType(startObj, Tube)
                ' With no outgoing item this path ends here and control falls through to the final
                ' Return False.
                If tubeObj.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(tubeObj.OutItems(0), objectType) Then
                        Return True
                    End If
                End If

            ' Same first-output rule as the tube case.
            Case Ppg.ObjectTypeKeys.安全しゃ断弁キット
                Dim ssvKit As SafetyShutoffValveKit = CType(startObj, SafetyShutoffValveKit)
                If ssvKit.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(ssvKit.OutItems(0), objectType) Then
                        Return True
                    End If
                End If

            ' Same first-output rule as the tube case.
            Case Ppg.ObjectTypeKeys.立上り立下がり
                Dim upDownObj As UpDown = CType(startObj, UpDown)
                If upDownObj.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(upDownObj.OutItems(0), objectType) Then
                        Return True
                    End If
                End If

            ' Branches fan out. Each outgoing item is searched in collection order, and the first
            ' successful subtree ends the whole search. An empty OutItems collection simply yields
            ' False for this path.
            Case Ppg.ObjectTypeKeys.分岐菅
                Dim branchObj As Branch = CType(startObj, Branch)
                For Each obj As Object In branchObj.OutItems
                    If GetBottomConnectedObjectType(obj, objectType) Then
                        Return True
                    End If
                Next

            ' Header joints fan out over all outputs like branches, whereas the upstream search
            ' follows only a header's first input.
            Case Ppg.ObjectTypeKeys.ヘッダー
                Dim headerJointObj As HeaderJoint = CType(startObj, HeaderJoint)
                For Each obj As Object In headerJointObj.OutItems
                    If GetBottomConnectedObjectType(obj, objectType) Then
                        Return True
                    End If
                Next

            ' Same first-output rule as the tube case.
            Case Ppg.ObjectTypeKeys.電磁弁
                Dim solenoidValveObj As SolenoidValve = CType(startObj, SolenoidValve)
                If solenoidValveObj.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(solenoidValveObj.OutItems(0), objectType) Then
                        Return True
                    End If
                End If

            ' Same first-output rule as the tube case.
            Case Ppg.ObjectTypeKeys.レデューサー
                Dim reducerObj As Reducer = CType(startObj, Reducer)
                If reducerObj.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(reducerObj.OutItems(0), objectType) Then
                        Return True
                    End If
                End If

            ' The valve's own OutItems are never read here; the way out is found geometrically
            ' instead.
            Case Ppg.ObjectTypeKeys.集合電磁弁
                Dim compoundSolenoidValveObj As CompoundSolenoidValve = CType(startObj, CompoundSolenoidValve)
                ' The valve is crossed only when it is fed by exactly one item and that item is a
                ' Tube. With no input, several inputs, or a non-tube input, this path yields
                ' False.
                If compoundSolenoidValveObj.InItems.Count = 1 AndAlso TypeOf (compoundSolenoidValveObj.InItems(0)) Is Tube Then
                    Dim upstreamTube As Tube = CType(compoundSolenoidValveObj.InItems(0), Tube)
                    ' Either end vertex of the feeding tube may touch function point 0, so the
                    ' tube's vertex order does not matter. If it touches, flow enters at point 0
                    ' and the search continues from the tube drawn at point 1. The ElseIf below is
                    ' the mirror case, entering at point 1 and leaving at point 0. If neither end
                    ' touches either point, nothing is followed.
                    If (upstreamTube.Shape.Vertexes.Item(0).Identical(compoundSolenoidValveObj.Shape.FunctionPoints(0).Location) Or _
                         upstreamTube.Shape.Vertexes.Item(upstreamTube.Shape.Vertexes.Count - 1).Identical(compoundSolenoidValveObj.Shape.FunctionPoints(0).Location)) Then
                        'Fを流れている場合
                        Dim searchPoint As Belnedex.DrawingObjects.SdoPoint = compoundSolenoidValveObj.Shape.FunctionPoints(1).Location
                        ' The outgoing tube is looked up on the drawing page rather than through
                        ' object links: a polyline on the refrigerant tubing layer with a vertex
                        ' at the opposite function point.
                        Dim foundShape As Belnedex.DrawingObjects.SdoShape = _root.MainWindow.SdoWrapper.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, _
                                                                                                                               searchPoint, _
                                                                                                                               Ppg.ReservedLayerKeys.RefrigerantTubing, _
                                                                                                                               Nothing, Nothing)
                        ' Only a found shape whose Tag holds a Tube is followed. A missing shape,
                        ' or one tagged with another kind of object, ends this path with False.
                        If foundShape IsNot Nothing AndAlso TypeOf (foundShape.Tag) Is Tube Then
                            upstreamTube = CType(foundShape.Tag, Tube)
                            ' Recursion continues from the found tube, which is held in
                            ' upstreamTube even though it lies on the outgoing side of the valve.
                            If GetBottomConnectedObjectType(upstreamTube, objectType) Then
                                Return True
                            End If
                        End If
                    ElseIf (upstreamTube.Shape.Vertexes.Item(0).Identical(compoundSolenoidValveObj.Shape.FunctionPoints(1).Location) Or _
                             upstreamTube.Shape.Vertexes.Item(upstreamTube.Shape.Vertexes.Count - 1).Identical(compoundSolenoidValveObj.Shape.FunctionPoints(1).Location)) Then
                        'R側を流れている場合
                        Dim searchPoint As Belnedex.DrawingObjects.SdoPoint = compoundSolenoidValveObj.Shape.FunctionPoints(0).Location
                        ' Mirror of the search above. The feeding tube touched function point 1,
                        ' so the outgoing tube is looked for at function point 0 on the same
                        ' layer.
                        Dim foundShape As Belnedex.DrawingObjects.SdoShape = _root.MainWindow.SdoWrapper.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, _
                                                                                                                               searchPoint, _
                                                                                                                               Ppg.ReservedLayerKeys.RefrigerantTubing, _
                                                                                                                               Nothing, Nothing)
                        ' Same Tag check as on the other side. The recursion below gets the tube
                        ' found at point 0.
                        If foundShape IsNot Nothing AndAlso TypeOf (foundShape.Tag) Is Tube Then
                            upstreamTube = CType(foundShape.Tag, Tube)
                            If GetBottomConnectedObjectType(upstreamTube, objectType) Then
                                Return True
                            End If
                        End If
                    End If
                End If

            ' HR boxes are crossed exactly like compound solenoid valves, but only when the root
            ' reports HRBoxSupported. Otherwise Exit Select turns the box into a dead end, and the
            ' method returns False for this path.
            Case Ppg.ObjectTypeKeys.HRBox
                'HRBOXが対象うlyの場合
                If _tubingSystem.Root.HRBoxSupported = False Then Exit Select
                'HRBoxの場合
                Dim hrBoxObj As HRBox = CType(startObj, HRBox)
                ' Same precondition as the compound solenoid valve: exactly one feeding item, and
                ' it must be a Tube.
                If hrBoxObj.InItems.Count = 1 AndAlso TypeOf (hrBoxObj.InItems(0)) Is Tube Then
                    Dim upstreamTube As Tube = CType(hrBoxObj.InItems(0), Tube)
                    ' Port matching uses the box's function points 0 and 1 in the same way as the
                    ' compound solenoid valve case, with either end vertex of the feeding tube
                    ' allowed to touch.
                    If (upstreamTube.Shape.Vertexes.Item(0).Identical(hrBoxObj.Shape.FunctionPoints(0).Location) Or _
                         upstreamTube.Shape.Vertexes.Item(upstreamTube.Shape.Vertexes.Count - 1).Identical(hrBoxObj.Shape.FunctionPoints(0).Location)) Then
                        'Fを流れている場合
                        Dim searchPoint As Belnedex.DrawingObjects.SdoPoint = hrBoxObj.Shape.FunctionPoints(1).Location
                        ' The outgoing tube is the refrigerant-tubing polyline found at function
                        ' point 1.
                        Dim foundShape As Belnedex.DrawingObjects.SdoShape = _root.MainWindow.SdoWrapper.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, _
                                                                                                                               searchPoint, _
                                                                                                                               Ppg.ReservedLayerKeys.RefrigerantTubing, _
                                                                                                                               Nothing, Nothing)
                        ' The path is followed only when the found shape is tagged with a Tube.
                        If foundShape IsNot Nothing AndAlso TypeOf (foundShape.Tag) Is Tube Then
                            upstreamTube = CType(foundShape.Tag, Tube)
                            If GetBottomConnectedObjectType(upstreamTube, objectType) Then
                                Return True
                            End If
                        End If
                    ElseIf (upstreamTube.Shape.Vertexes.Item(0).Identical(hrBoxObj.Shape.FunctionPoints(1).Location) Or _
                             upstreamTube.Shape.Vertexes.Item(upstreamTube.Shape.Vertexes.Count - 1).Identical(hrBoxObj.Shape.FunctionPoints(1).Location)) Then
                        'R側を流れている場合
                        Dim searchPoint As Belnedex.DrawingObjects.SdoPoint = hrBoxObj.Shape.FunctionPoints(0).Location
                        ' Mirror case: entered at function point 1, so the search looks for the
                        ' outgoing tube at function point 0.
                        Dim foundShape As Belnedex.DrawingObjects.SdoShape = _root.MainWindow.SdoWrapper.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, _
                                                                                                                               searchPoint, _
                                                                                                                               Ppg.ReservedLayerKeys.RefrigerantTubing, _
                                                                                                                               Nothing, Nothing)
                        If foundShape IsNot Nothing AndAlso TypeOf (foundShape.Tag) Is Tube Then
                            upstreamTube = CType(foundShape.Tag, Tube)
                            If GetBottomConnectedObjectType(upstreamTube, objectType) Then
                                Return True
                            End If
                        End If
                    End If
                End If

            ' Same first-output rule as the tube case.
            Case Ppg.ObjectTypeKeys.氷蓄熱ユニット
                Dim iceThermalStorageUnitObj As IceThermalStorageUnit = CType(startObj, IceThermalStorageUnit)
                If iceThermalStorageUnitObj.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(iceThermalStorageUnitObj.OutItems(0), objectType) Then
                        Return True
                    End If
                End If

            ' Risers appear in linked pairs through ConnectedRiser.
            Case Ppg.ObjectTypeKeys.ライザー
                Dim riserObj As Riser = CType(startObj, Riser)
                ' The riser is followed only when both it and its ConnectedRiser have outgoing
                ' items. The search then continues from this riser's own first output, not from
                ' the connected riser's.
                If riserObj.OutItems.Count > 0 AndAlso riserObj.ConnectedRiser.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(riserObj.OutItems(0), objectType) Then
                        Return True
                    End If
                End If
                ' ===== 20140206 修正ココカラ 上の配管に繋がっていないライザーは下表示は無い。 =====
            Case Ppg.ObjectTypeKeys.室内機, Ppg.ObjectTypeKeys.室外機
                ' Indoor and outdoor units end a downstream path with False. Reaching one counts
                ' as a match only through Case objectType above.
                Return False
                ' ===== 20140206 修正ココマテ 上の配管に繋がっていないライザーは下表示は無い。 =====
        End Select

        ' Reached when no traversal case found a match, including for object kinds that have no
        ' case here, which are dead ends.
        Return False

    End Function

    ''' <summary>
    ''' Looks downstream for another object of the same kind as targetObject, instead of for a given
    ''' type key. The match is on kind, not identity: any reachable object of targetObject's kind
    ''' other than targetObject itself satisfies it. Calling it with startObj set to targetObject
    ''' therefore asks whether another object of that kind lies below the target.
    ''' </summary>
    Public Function GetBottomConnectedObjectType(ByVal startObj As Object, _
                                                 ByVal targetObject As Object) As Boolean

        ' All checks and casts below use startObjClone, which is assigned from startObj and never
        ' reassigned.
        Dim startObjClone As Object = startObj
        'ターゲットオブジェクトと同じオブジェクトの種類のシェイプタグが
        'スタートオブジェクトに設定されていればtrueを返す。
        If Ppg.GetObjectType(startObjClone) = Ppg.GetObjectType(targetObject) Then
            ' When the start is the target itself, this test fails and the search goes on through
            ' its outputs, so the target never reports itself. Example: target tube T0 leads to
            ' reducer R, and R leads to tube T1. T0 is skipped as the same object, R differs in
            ' kind, and T1 is a tube distinct from T0, so the search returns True.
            If startObjClone IsNot targetObject Then
                Return True
            End If
        End If
        ' The traversal cases mirror the type-key overload, passing targetObject unchanged into
        ' every recursive call.
        Select Case Ppg.GetObjectType(startObjClone)

            ' Only the first outgoing item is followed.
            Case Ppg.ObjectTypeKeys.配管
                Dim tubeObj As Tube = CType(startObjClone, Tube)
                If tubeObj.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(tubeObj.OutItems(0), targetObject) Then
                        Return True
                    End If
                End If

            Case Ppg.ObjectTypeKeys.安全しゃ断弁キット
                Dim ssvKit As SafetyShutoffValveKit = CType(startObjClone, SafetyShutoffValveKit)
                If ssvKit.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(ssvKit.OutItems(0), targetObject) Then
                        Return True
                    End If
                End If

            Case Ppg.ObjectTypeKeys.立上り立下がり
                Dim upDownObj As UpDown = CType(startObjClone, UpDown)
                If upDownObj.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(upDownObj.OutItems(0), targetObject) Then
                        Return True
                    End If
                End If

            ' Every branch output is searched in order, stopping at the first success.
            Case Ppg.ObjectTypeKeys.分岐菅
                Dim branchObj As Branch = CType(startObjClone, Branch)
                For Each obj As Object In branchObj.OutItems
                    If GetBottomConnectedObjectType(obj, targetObject) Then
                        Return True
                    End If
                Next

            ' Header outputs fan out the same way as branch outputs.
            Case Ppg.ObjectTypeKeys.ヘッダー
                Dim headerJointObj As HeaderJoint = CType(startObjClone, HeaderJoint)
                For Each obj As Object In headerJointObj.OutItems
                    If GetBottomConnectedObjectType(obj, targetObject) Then
                        Return True
                    End If
                Next

            Case Ppg.ObjectTypeKeys.電磁弁
                Dim solenoidValveObj As SolenoidValve = CType(startObjClone, SolenoidValve)
                If solenoidValveObj.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(solenoidValveObj.OutItems(0), targetObject) Then
                        Return True
                    End If
                End If

            Case Ppg.ObjectTypeKeys.レデューサー
                Dim reducerObj As Reducer = CType(startObjClone, Reducer)
                If reducerObj.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(reducerObj.OutItems(0), targetObject) Then
                        Return True
                    End If
                End If

            ' Crossed geometrically as in the type-key overload: exactly one feeding Tube is
            ' required, and the tube at the opposite function point is found on the page.
            Case Ppg.ObjectTypeKeys.集合電磁弁
                Dim compoundSolenoidValveObj As CompoundSolenoidValve = CType(startObjClone, CompoundSolenoidValve)
                If compoundSolenoidValveObj.InItems.Count = 1 AndAlso TypeOf (compoundSolenoidValveObj.InItems(0)) Is Tube Then
                    Dim upstreamTube As Tube = CType(compoundSolenoidValveObj.InItems(0), Tube)
                    ' Feeding tube at function point 0 means the search continues at point 1. The
                    ' ElseIf handles the reverse case.
                    If (upstreamTube.Shape.Vertexes.Item(0).Identical(compoundSolenoidValveObj.Shape.FunctionPoints(0).Location) Or _
                         upstreamTube.Shape.Vertexes.Item(upstreamTube.Shape.Vertexes.Count - 1).Identical(compoundSolenoidValveObj.Shape.FunctionPoints(0).Location)) Then
                        'Fを流れている場合
                        Dim searchPoint As Belnedex.DrawingObjects.SdoPoint = compoundSolenoidValveObj.Shape.FunctionPoints(1).Location
                        Dim foundShape As Belnedex.DrawingObjects.SdoShape = _root.MainWindow.SdoWrapper.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, _
                                                                                                                               searchPoint, _
                                                                                                                               Ppg.ReservedLayerKeys.RefrigerantTubing, _
                                                                                                                               Nothing, Nothing)
                        ' A found shape is followed only if its Tag is a Tube.
                        If foundShape IsNot Nothing AndAlso TypeOf (foundShape.Tag) Is Tube Then
                            upstreamTube = CType(foundShape.Tag, Tube)
                            If GetBottomConnectedObjectType(upstreamTube, targetObject) Then
                                Return True
                            End If
                        End If
                    ElseIf (upstreamTube.Shape.Vertexes.Item(0).Identical(compoundSolenoidValveObj.Shape.FunctionPoints(1).Location) Or _
                             upstreamTube.Shape.Vertexes.Item(upstreamTube.Shape.Vertexes.Count - 1).Identical(compoundSolenoidValveObj.Shape.FunctionPoints(1).Location)) Then
                        'R側を流れている場合
                        Dim searchPoint As Belnedex.DrawingObjects.SdoPoint = compoundSolenoidValveObj.Shape.FunctionPoints(0).Location
                        Dim foundShape As Belnedex.DrawingObjects.SdoShape = _root.MainWindow.SdoWrapper.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, _
                                                                                                                               searchPoint, _
                                                                                                                               Ppg.ReservedLayerKeys.RefrigerantTubing, _
                                                                                                                               Nothing, Nothing)
                        If foundShape IsNot Nothing AndAlso TypeOf (foundShape.Tag) Is Tube Then
                            upstreamTube = CType(foundShape.Tag, Tube)
                            If GetBottomConnectedObjectType(upstreamTube, targetObject) Then
                                Return True
                            End If
                        End If
                    End If
                End If

            ' If HR boxes are not supported, the box ends this path with False.
            Case Ppg.ObjectTypeKeys.HRBox
                'HRBOXが対象うlyの場合
                If _tubingSystem.Root.HRBoxSupported = False Then Exit Select
                'HRBoxの場合
                Dim hrBoxObj As HRBox = CType(startObjClone, HRBox)
                ' The HR box is crossed geometrically under the same single-tube-input rule as the
                ' compound solenoid valve.
                If hrBoxObj.InItems.Count = 1 AndAlso TypeOf (hrBoxObj.InItems(0)) Is Tube Then
                    Dim upstreamTube As Tube = CType(hrBoxObj.InItems(0), Tube)
                    If (upstreamTube.Shape.Vertexes.Item(0).Identical(hrBoxObj.Shape.FunctionPoints(0).Location) Or _
                         upstreamTube.Shape.Vertexes.Item(upstreamTube.Shape.Vertexes.Count - 1).Identical(hrBoxObj.Shape.FunctionPoints(0).Location)) Then
                        'Fを流れている場合
                        Dim searchPoint As Belnedex.DrawingObjects.SdoPoint = hrBoxObj.Shape.FunctionPoints(1).Location
                        Dim foundShape As Belnedex.DrawingObjects.SdoShape = _root.MainWindow.SdoWrapper.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, _
                                                                                                                               searchPoint, _
                                                                                                                               Ppg.ReservedLayerKeys.RefrigerantTubing, _
                                                                                                                               Nothing, Nothing)
                        If foundShape IsNot Nothing AndAlso TypeOf (foundShape.Tag) Is Tube Then
                            upstreamTube = CType(foundShape.Tag, Tube)
                            If GetBottomConnectedObjectType(upstreamTube, targetObject) Then
                                Return True
                            End If
                        End If
                    ElseIf (upstreamTube.Shape.Vertexes.Item(0).Identical(hrBoxObj.Shape.FunctionPoints(1).Location) Or _
                             upstreamTube.Shape.Vertexes.Item(upstreamTube.Shape.Vertexes.Count - 1).Identical(hrBoxObj.Shape.FunctionPoints(1).Location)) Then
                        'R側を流れている場合
                        Dim searchPoint As Belnedex.DrawingObjects.SdoPoint = hrBoxObj.Shape.FunctionPoints(0).Location
                        Dim foundShape As Belnedex.DrawingObjects.SdoShape = _root.MainWindow.SdoWrapper.SearchSdoPolylineShapeByVertex(_tubingSystem.SdoPage, _
                                                                                                                               searchPoint, _
                                                                                                                               Ppg.ReservedLayerKeys.RefrigerantTubing, _
                                                                                                                               Nothing, Nothing)
                        If foundShape IsNot Nothing AndAlso TypeOf (foundShape.Tag) Is Tube Then
                            upstreamTube = CType(foundShape.Tag, Tube)
                            If GetBottomConnectedObjectType(upstreamTube, targetObject) Then
                                Return True
                            End If
                        End If
                    End If
                End If

            ' Only the first outgoing item is followed.
            Case Ppg.ObjectTypeKeys.氷蓄熱ユニット
                Dim iceThermalStorageUnitObj As IceThermalStorageUnit = CType(startObjClone, IceThermalStorageUnit)
                If iceThermalStorageUnitObj.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(iceThermalStorageUnitObj.OutItems(0), targetObject) Then
                        Return True
                    End If
                End If

            ' Riser pairs are handled as in the type-key overload.
            Case Ppg.ObjectTypeKeys.ライザー
                Dim riserObj As Riser = CType(startObjClone, Riser)
                ' Both this riser and its ConnectedRiser need outputs, and the walk goes on from
                ' this riser's first output.
                If riserObj.OutItems.Count > 0 AndAlso riserObj.ConnectedRiser.OutItems.Count > 0 Then
                    If GetBottomConnectedObjectType(riserObj.OutItems(0), targetObject) Then
                        Return True
                    End If
                End If
                ' ===== 20140206 修正ココカラ 上の配管に繋がっていないライザーは下表示は無い。 =====
            Case Ppg.ObjectTypeKeys.室内機, Ppg.ObjectTypeKeys.室外機
                ' The same-kind test runs before this Select, so a target that is itself an indoor
                ' or outdoor unit can still match another such unit. Otherwise these units end the
                ' path.
                Return False
                ' ===== 20140206 修正ココマテ 上の配管に繋がっていないライザーは下表示は無い。 =====
        End Select

        ' No match was found along any path from this start object.
        Return False

    End Function

    ''' <summary>
    ''' Upstream search that returns True when startObj, or an object reached through incoming
    ''' items, has the requested type key, and stores that object in foundObject. foundObject is
    ''' passed ByRef into every recursive call, so the matching object reaches the original caller.
    ''' It is written only on a match, so after a False result it still holds whatever the caller
    ''' passed in.
    ''' </summary>
    Public Function GetTopConnectedObjectType(ByVal startObj As Object, _
                                              ByVal objectType As Ppg.ObjectTypeKeys, _
                                              Optional ByRef foundObject As Object = Nothing) As Boolean

        ' As in the downstream search, Case objectType is tested first, so the requested kind
        ' matches even for an HR box when HR box support is off.
        Select Case Ppg.GetObjectType(startObj)
            Case objectType
                ' foundObject is set only at the matching node; the enclosing calls just pass True
                ' upward.
                foundObject = startObj
                Return True

            Case Ppg.ObjectTypeKeys.配管
                Dim tubeObj As Tube = CType(startObj, Tube)
                ' Only the first incoming item is followed, and with no input the path ends with
                ' False.
                If tubeObj.InItems.Count > 0 Then
                    If GetTopConnectedObjectType(tubeObj.InItems(0), objectType, foundObject) Then
                        Return True
                    End If
                End If

            Case Ppg.ObjectTypeKeys.安全しゃ断弁キット
                Dim ssvKit As SafetyShutoffValveKit = CType(startObj, SafetyShutoffValveKit)
                If ssvKit.InItems.Count > 0 Then
                    If GetTopConnectedObjectType(ssvKit.InItems(0), objectType, foundObject) Then
                        Return True
                    End If
                End If

            Case Ppg.ObjectTypeKeys.立上り立下がり
                Dim upDownObj As UpDown = CType(startObj, UpDown)
                If upDownObj.InItems.Count > 0 Then
                    If GetTopConnectedObjectType(upDownObj.InItems(0), objectType, foundObject) Then
                        Return True
                    End If
                End If

            ' Branches search every input in order and stop at the first success. That successful
            ' call is the one that sets foundObject.
            Case Ppg.ObjectTypeKeys.分岐菅
                Dim branchObj As Branch = CType(startObj, Branch)
                For Each obj As Object In branchObj.InItems
                    If GetTopConnectedObjectType(obj, objectType, foundObject) Then
                        Return True
                    End If
                Next

            Case Ppg.ObjectTypeKeys.ヘッダー
                Dim headerJointObj As HeaderJoint = CType(startObj, HeaderJoint)
                ' Headers follow only their first input here, while the downstream search fans out
                ' over all header outputs.
                If headerJointObj.InItems.Count > 0 Then
                    If GetTopConnectedObjectType(headerJointObj.InItems(0), objectType, foundObject) Then
                        Return True
                    End If
                End If

            Case Ppg.ObjectTypeKeys.電磁弁
                Dim solenoidValveObj As SolenoidValve = CType(startObj, SolenoidValve)
                If solenoidValveObj.InItems.Count > 0 Then
                    If GetTopConnectedObjectType(solenoidValveObj.InItems(0), objectType, foundObject) Then
                        Return True
                    End If
                End If

            Case Ppg.ObjectTypeKeys.レデューサー
                Dim reducerObj As Reducer = CType(startObj, Reducer)
                If reducerObj.InItems.Count > 0 Then
                    If GetTopConnectedObjectType(reducerObj.InItems(0), objectType, foundObject) Then
                        Return True
                    End If
                End If

            Case Ppg.ObjectTypeKeys.集合電磁弁
                Dim compoundSolenoidValveObj As CompoundSolenoidValve = CType(startObj, CompoundSolenoidValve)
                ' Upstream, compound solenoid valves are followed through their first input
                ' directly, with no function-point geometry and no exactly-one-input requirement.
                If compoundSolenoidValveObj.InItems.Count > 0 Then
                    If GetTopConnectedObjectType(compoundSolenoidValveObj.InItems(0), objectType, foundObject) Then
                        Return True
                    End If
                End If

            ' With HR box support off, an HR box is a dead end upstream as well.
            Case Ppg.ObjectTypeKeys.HRBox
                'HRBOXが対象うlyの場合
                If _tubingSystem.Root.HRBoxSupported = False Then Exit Select
                'HRBoxの場合
                Dim hrBoxObj As HRBox = CType(startObj, HRBox)
                ' When supported, the box is climbed through its first input only.
                If hrBoxObj.InItems.Count > 0 Then
                    If GetTopConnectedObjectType(hrBoxObj.InItems(0), objectType, foundObject) Then
                        Return True
                    End If
                End If

            Case Ppg.ObjectTypeKeys.氷蓄熱ユニット
                Dim iceThermalStorageUnitObj As IceThermalStorageUnit = CType(startObj, IceThermalStorageUnit)
                ' Only the first incoming item is followed.
                If iceThermalStorageUnitObj.InItems.Count > 0 Then
                    If GetTopConnectedObjectType(iceThermalStorageUnitObj.InItems(0), objectType, foundObject) Then
                        Return True
                    End If
                End If

            ' Indoor units are climbed through their first input, unlike the downstream search
            ' where they end a path. Outdoor units have no case here, so they end an upstream path
            ' with False unless they are the requested kind.
            Case Ppg.ObjectTypeKeys.室内機
                Dim indoorUnitObj As IndoorUnit = CType(startObj, IndoorUnit)
                If indoorUnitObj.InItems.Count > 0 Then
                    If GetTopConnectedObjectType(indoorUnitObj.InItems(0), objectType, foundObject) Then
                        Return True
                    End If
                End If

            Case Ppg.ObjectTypeKeys.ライザー
                Dim riserObj As Riser = CType(startObj, Riser)
                ' The riser is followed only when both it and its ConnectedRiser have incoming
                ' items. The search continues from this riser's first input.
                If riserObj.InItems.Count > 0 AndAlso riserObj.ConnectedRiser.InItems.Count > 0 Then
                    If GetTopConnectedObjectType(riserObj.InItems(0), objectType, foundObject) Then
                        Return True
                    End If
                End If
        End Select

        ' No upstream object of the requested kind was found, and foundObject is left untouched.
        Return False

    End Function

End Class
End Namespace

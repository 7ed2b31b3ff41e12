' Drawing-side behaviour for a tubing system: it rotates tee and branch symbols to match the tubes
' that meet them, picks a header joint size from the fixed data tables according to the
' application mode, attaches RAP valves to indoor unit feed tubes, rebuilds the cleanless piping
' kits for each outdoor unit, reports whether any tube has a length, and merges two tubes across a
' reducer. Every method works through the parent system and its root, which the constructor
' captures. RemoveReducer changes the tube topology, so it finishes by refreshing branches,
' connections and the information layer, then resets the undo buffers.
Imports Lorvolin.FixedDataObjects
Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing.DrawingTools
Imports Belnedex.CadDrawing
Imports Lorvolin.BaseCollections


Namespace DocumentObjects
Partial Public Class TubingSystemDrawing_Drawing
    Inherits TubingSystemDrawing

#Region " Constructor "

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="ts">親の配管系統オブジェクト</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ts As TubingSystem)
        ' The base class is built first; the root is then read from the parent system, so image
        ' lookups and the ApplicationMode checks in the other methods all go through that system's
        ' root.
        MyBase.New(ts)
        ' このメソッドは削除しないでください。
        _tubingSystem = ts
        _root = _tubingSystem.Root
    End Sub
#End Region

#Region " Methods "


    ''' <summary>
    ''' モデルのシリアル番号を再配置する(優先度が低い)
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub RefreshModelNumbers()

    End Sub

    ''' <summary>
    ''' Each in and out tube that touches the tee pin gives one angle, the direction leaving the
    ''' pin. With exactly three angles, the pair closest to a straight line (180 degrees apart) is
    ''' treated as the through run, and the remaining angle becomes the shape angle. Example: angles
    ''' 0, 180, 90 give g1 = 0, g2 = 90, g3 = 90, so g1 is smallest and the angle is 90.
    ''' </summary>
    Protected Overrides Sub SetTeesImage(br As Branch, orgFlg As Boolean)

        ' The image is set even when the rotation below is skipped because the count is not three.
        br.Shape.Image = _root.ImageManager.GetImage("tees_right")

        ' In-item angles come first and out-item angles follow; the indices used in the selection
        ' below depend on this order.
        Dim angleList As New List(Of Double)
        For Each t As Tube In br.InItems
            If t IsNot Nothing Then
                If t.Shape IsNot Nothing Then
                    Dim pin1 As SdoPoint = t.Shape.Vertexes.Item(0)
                    Dim pin2 As SdoPoint = t.Shape.Vertexes.Item(1)
                    Dim firstPin As SdoPoint = t.Shape.Vertexes.Item(0)
                    Dim secondPin As SdoPoint = t.Shape.Vertexes.Item(1)


                    ' The start point is the tube end that lies exactly on the tee pin and the end
                    ' point is its neighbouring vertex, so the angle points away from the tee. The
                    ' coordinates must match exactly.
                    Dim startP As New SdoPoint
                    Dim endP As New SdoPoint
                    If t.Shape.Vertexes.Item(0).X = br.Shape.Pin.X AndAlso t.Shape.Vertexes.Item(0).Y = br.Shape.Pin.Y Then
                        startP.X = t.Shape.Vertexes.Item(0).X
                        startP.Y = t.Shape.Vertexes.Item(0).Y
                        endP.X = t.Shape.Vertexes.Item(1).X
                        endP.Y = t.Shape.Vertexes.Item(1).Y
                    ElseIf t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).X = br.Shape.Pin.X AndAlso t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).Y = br.Shape.Pin.Y Then
                        startP.X = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).X
                        startP.Y = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).Y
                        endP.X = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 2).X
                        endP.Y = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 2).Y
                    Else
                        ' A tube with neither end on the pin adds no angle, so the count can fall
                        ' short of three and the tee keeps its current rotation.
                        Continue For
                    End If

                    ' The line angle is converted with SdoMath.Degrees so that the 180 comparisons
                    ' below are made in the same units.
                    Dim a As Double = Belnedex.DrawingObjects.SdoTools.GetLineAngle(startP, endP)
                    a = SdoMath.Degrees(a)
                    angleList.Add(a)
                End If
            End If
        Next
        ' Out tubes are measured the same way and added after the in tubes.
        For Each t As Tube In br.OutItems
            If t IsNot Nothing Then
                If t.Shape IsNot Nothing Then
                    Dim pin1 As SdoPoint = t.Shape.Vertexes.Item(0)
                    Dim pin2 As SdoPoint = t.Shape.Vertexes.Item(1)
                    Dim firstPin As SdoPoint = t.Shape.Vertexes.Item(0)
                    Dim secondPin As SdoPoint = t.Shape.Vertexes.Item(1)

                    Dim startP As New SdoPoint
                    Dim endP As New SdoPoint
                    If t.Shape.Vertexes.Item(0).X = br.Shape.Pin.X AndAlso t.Shape.Vertexes.Item(0).Y = br.Shape.Pin.Y Then
                        startP.X = t.Shape.Vertexes.Item(0).X
                        startP.Y = t.Shape.Vertexes.Item(0).Y
                        endP.X = t.Shape.Vertexes.Item(1).X
                        endP.Y = t.Shape.Vertexes.Item(1).Y
                    ElseIf t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).X = br.Shape.Pin.X AndAlso t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).Y = br.Shape.Pin.Y Then
                        startP.X = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).X
                        startP.Y = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).Y
                        endP.X = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 2).X
                        endP.Y = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 2).Y
                    Else
                        Continue For
                    End If


                    Dim a As Double = Belnedex.DrawingObjects.SdoTools.GetLineAngle(startP, endP)
                    a = SdoMath.Degrees(a)
                    angleList.Add(a)
                End If
            End If
        Next


        ' Each g is the distance of a pair from being straight. Because the comparisons are
        ' strict, ties go to the Else paths. Example: g1 = g2 = 10 and g3 = 50 takes the outer
        ' Else, where g2 < g3 selects angleList(1).
        If angleList.Count = 3 Then
            Dim g1 As Double = Math.Abs(180 - Math.Abs(angleList(0) - angleList(1)))
            Dim g2 As Double = Math.Abs(180 - Math.Abs(angleList(0) - angleList(2)))
            Dim g3 As Double = Math.Abs(180 - Math.Abs(angleList(1) - angleList(2)))
            Dim a As Double = 0
            If g1 < g2 Then
                If g1 < g3 Then
                    'g1が最小の場合、angleList(2)の角度
                    a = angleList(2)
                Else
                    'g3が最小の場合、angleList(0)の角度
                    a = angleList(0)
                End If
            Else
                If g2 < g3 Then
                    'g2が最小の場合、angleList(1)の角度
                    a = angleList(1)
                Else
                    'g3が最小の場合、angleList(0)の角度
                    a = angleList(0)
                End If
            End If

            ' Refresh redraws the symbol at its new angle.
            br.Shape.Angle = a
            br.Shape.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Only a branch with exactly one tube is rotated. A single in tube is checked first, then a
    ''' single out tube; with neither, nothing changes.
    ''' </summary>
    Protected Overrides Sub SetBanchImage(br As Branch)

        Dim t As Tube = Nothing
        If br.InItems.Count = 1 AndAlso TypeOf (br.InItems.Item(0)) Is Tube Then
            t = DirectCast(br.InItems.Item(0), Tube)
        ElseIf br.OutItems.Count = 1 AndAlso TypeOf (br.OutItems.Item(0)) Is Tube Then
            t = DirectCast(br.OutItems.Item(0), Tube)
        End If

        If t IsNot Nothing Then
            If t.Shape IsNot Nothing Then

                Dim pin1 As SdoPoint = t.Shape.Vertexes.Item(0)
                Dim pin2 As SdoPoint = t.Shape.Vertexes.Item(1)
                Dim firstPin As SdoPoint = t.Shape.Vertexes.Item(0)
                Dim secondPin As SdoPoint = t.Shape.Vertexes.Item(1)

                Dim startP As New SdoPoint
                Dim endP As New SdoPoint
                If t.Shape.Vertexes.Item(0).X = br.Shape.Pin.X AndAlso t.Shape.Vertexes.Item(0).Y = br.Shape.Pin.Y Then
                    startP.X = t.Shape.Vertexes.Item(0).X
                    startP.Y = t.Shape.Vertexes.Item(0).Y
                    endP.X = t.Shape.Vertexes.Item(1).X
                    endP.Y = t.Shape.Vertexes.Item(1).Y
                ElseIf t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).X = br.Shape.Pin.X AndAlso t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).Y = br.Shape.Pin.Y Then
                    startP.X = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).X
                    startP.Y = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 1).Y
                    endP.X = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 2).X
                    endP.Y = t.Shape.Vertexes.Item(t.Shape.Vertexes.Count - 2).Y
                Else
                    ' If the tube does not end on the branch pin, the branch keeps its current
                    ' angle.
                    Exit Sub
                End If

                Dim a As Double = Belnedex.DrawingObjects.SdoTools.GetLineAngle(startP, endP)
                a = SdoMath.Degrees(a)

                ' The symbol sits 90 degrees off the tube direction. Example: a tube leaving the
                ' pin at 90 degrees gives a shape angle of 0.
                br.Shape.Angle = a - 90
                br.Shape.Refresh()

            End If

        End If

    End Sub


    ''' <summary>
    ''' 流入管の接続本数と、流入管の継ぎ手によって、自動的に管接手ヘッダー継ぎ手サイズを決定する
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function SetHeaderSize(hj As HeaderJoint) As FixedHeaderJoint

        ' Nothing is returned for any other application mode, and in 国内 mode when no entry
        ' matches.
        Dim retHd As FixedHeaderJoint = Nothing
        Select Case _root.ApplicationMode

            Case Root.ApplicationModeKeys.海外版

                ' The capacity of the indoor units below this joint decides the size. hj.Master is
                ' kept if nothing fits; otherwise the first entry in list order with a matching
                ' group and Capacity >= cap wins. Example: with capacities 15, 25, 40 in that
                ' order, cap 20 selects 25.
                Dim cap As Double = _tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(hj, False, Nothing)
                retHd = hj.Master

                For Each fhd As FixedHeaderJoint In FixedDatas.HeaderJoints
                    If fhd.GroupID <> _tubingSystem.OutdoorUnitDivision.HeaderBranchGroupKey Then Continue For
                    If cap <= fhd.Capacity Then
                        retHd = fhd
                        Exit For
                    End If
                Next
            Case Root.ApplicationModeKeys.国内
                ' Only the first in-item is considered, and it must be a tube that has a Master;
                ' otherwise the result stays Nothing.
                If hj.InItems.Count > 0 AndAlso TypeOf (hj.InItems.Item(0)) Is Tube Then

                    Dim t As Tube = DirectCast(hj.InItems.Item(0), Tube)

                    If t.Master IsNot Nothing = True Then
                        For Each fhd As FixedHeaderJoint In FixedDatas.HeaderJoints

                            If fhd.GroupID <> _tubingSystem.OutdoorUnitDivision.HeaderBranchGroupKey Then Continue For

                            ' For these two division IDs, the tube type must also equal the
                            ' entry's TubeTypeBitFlg.
                            If (_tubingSystem.OutdoorUnitDivisionID = 10038 OrElse _tubingSystem.OutdoorUnitDivisionID = 15027) AndAlso t.Type <> fhd.TubeTypeBitFlg Then Continue For

                            'ガスサイズ、リキッドサイズ
                            If (CDbl(t.Master.GasPipeSize) >= fhd.MinGas And CDbl(t.Master.GasPipeSize) <= fhd.MaxGas) And (CDbl(t.Master.LiquidPipeSize) >= fhd.MinLiquid And CDbl(t.Master.LiquidPipeSize) <= fhd.MaxLiquid) Then
                                retHd = fhd
                                Exit For
                            End If
                        Next

                    End If
                End If
        End Select

        Return retHd

    End Function

    ''' <summary>
    ''' RAP弁を自動生成する
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub AutoCreateRAPValve()

        ' Valves are assigned only when a division is set, the typical outdoor master does not
        ' disable automatic RAP valves, and the division is not 3-way. Tubes that are skipped here
        ' keep whatever RAP settings they already had.
        If _tubingSystem.OutdoorUnitDivision Is Nothing = False AndAlso _
        _tubingSystem.OutdoorUnits.Typical.MasterDivision.RAPValveNotAutoFlg = False AndAlso _
        _tubingSystem.OutdoorUnitDivision.Is3way = False Then

            For Each indoor As IndoorUnit In _tubingSystem.IndoorUnits

                If indoor.Master IsNot Nothing Then

                    Dim rapKey As Integer = 0
                    ' An index of 0 selects key 1; any other value selects key 2.
                    If _tubingSystem.OutdoorUnitDivision.AttachedRAPValveIndex = 0 Then
                        rapKey = indoor.Master.RAPValveKey1
                    Else
                        rapKey = indoor.Master.RAPValveKey2
                    End If

                    ' The key must be positive and exist in the fixed RAP valve table, and the
                    ' indoor unit must be fed by exactly one item, which must be a tube.
                    If rapKey > 0 AndAlso FixedDatas.RAPValves.Contains(rapKey) AndAlso indoor.InItems.Count = 1 AndAlso TypeOf (indoor.InItems.Item(0)) Is Tube Then

                        Dim t As Tube = DirectCast(indoor.InItems.Item(0), Tube)
                        '室内機との間に分岐があるかで分ける
                        If t.InItems.Count = 1 AndAlso TypeOf (t.InItems.Item(0)) Is OutdoorUnit = False Then

                            'RAP弁がついている場合
                            t.RAPValveConnected = True
                            t.RAPValveMaster = FixedDatas.RAPValves.Item(rapKey)
                            ' If the tube starts at the indoor pin, the valve sits on its first
                            ' segment. Otherwise it sits on the last segment, which starts at
                            ' Count - 2; a 4-vertex tube gives index 2.
                            If t.Shape.Vertexes.Item(0).Equals(indoor.Shape.Pin) Then
                                t.RAPValvePosIndex = 0
                            Else
                                t.RAPValvePosIndex = t.Shape.Vertexes.Count - 2
                            End If

                        End If

                    End If
                End If
            Next

        End If
    End Sub


    ''' <summary>
    ''' Existing kits and their shapes are always removed first, so each call rebuilds from scratch.
    ''' Without an outdoor division, the kits are only deleted.
    ''' </summary>
    Public Overrides Sub AutoCreateCleanlessPipingKit()
        Dim isDeleteOnly As Boolean = False
        If Me._tubingSystem.OutdoorUnitDivision Is Nothing Then
            isDeleteOnly = True
        End If

        For Each ck As CleanlessPipingKit In Me._tubingSystem.CleanlessPipingKits
            ' The parent link is cleared before the shape is removed. Kits created without a shape
            ' are skipped here.
            If ck.Shape IsNot Nothing AndAlso ck.Floor.Page.Shapes.Contains(ck.Shape.Key) Then
                ck.Floor.Page.Shapes.Item(ck.Shape.Key).ParentShapeKey = 0
                ck.Floor.Page.Shapes.Remove(ck.Shape.Key, False)
            End If
        Next

        ' The list is emptied even for kits whose shape was not on the page.
        Me._tubingSystem.CleanlessPipingKits.Clear()

        If isDeleteOnly = True Then Exit Sub

        For Each outdoor As OutdoorUnit In Me._tubingSystem.OutdoorUnits
            ' An empty kit name means the outdoor unit has no kit.
            If outdoor.Master.CleanlessPipingKit <> "" Then

                ' When IsNaizo is true, the kit gets a drawn image on the outdoor unit's floor.
                ' Otherwise it is created as a data-only object on the active floor, with its
                ' ObjectType set.
                If FixedDatas.CleanlessPipingKits.IsNaizo(outdoor.Master.CleanlessPipingKit) Then

                    Dim ck As CleanlessPipingKit = Nothing
                    ck = Me._tubingSystem.CleanlessPipingKits.Add

                    ck.Floor = outdoor.Floor
                    ck.OutdoorUnitKey = outdoor.Key
                    ck.Master = FixedDatas.CleanlessPipingKits.FindModelName(outdoor.Master.CleanlessPipingKit)

                    ' With the CenterMiddle pin, this point is the centre of the image:
                    ' horizontally at the outdoor pin X, and 5 units from the outdoor shape's
                    ' left-bottom Y.
                    Dim p As New SdoPoint(outdoor.Shape.Pin.X, outdoor.Shape.GetLeftBottomPoint.Y + 5)
                    Dim newShape As SdoImageShape = ck.Floor.Page.Shapes.AddImage(p, Me._root.ImageManager.GetImage("cleanless_pipingkit"), ReservedLayerKeys.Branch)
                    newShape.PinType = SdoShapePinTypes.CenterMiddle
                    newShape.Width = 200
                    newShape.Height = 200
                    newShape.SizeLocked = True

                    ' The kit and its shape refer to each other through Shape and Tag. The shape
                    ' is locked in place and parented to the outdoor shape, and that parent link
                    ' is what the deletion loop resets.
                    ck.Shape = newShape
                    newShape.Tag = ck
                    newShape.MoveLocked = True
                    newShape.ParentShapeKey = outdoor.Shape.Key
                    newShape.ParentAsync = True
                    outdoor.Shape.Refresh()
                    newShape.Refresh()

                Else
                    ' No shape is assigned, so a later call removes this kit only by clearing the
                    ' list.
                    Dim ck As CleanlessPipingKit = Me._tubingSystem.CleanlessPipingKits.Add
                    ck.Floor = Me._tubingSystem.ActiveFloor
                    ck.ObjectType = ObjectTypeKeys.洗浄レス配管キット
                    ck.OutdoorUnitKey = outdoor.Key
                    ck.Master = FixedDatas.CleanlessPipingKits.FindModelName(outdoor.Master.CleanlessPipingKit)
                End If
            End If


        Next

    End Sub

    ''' <summary>管図面上で長さ指定された配管が存在する場合True,全くない場合False</summary>
    Public Overrides ReadOnly Property IsValidTubingLength As Boolean
        Get
            ' True as soon as one tube has a positive length; an empty tube list gives False.
            Dim ret As Boolean = False
            For Each t As Tube In _tubingSystem.Tubes
                If t.Length > 0 Then
                    ret = True
                    Exit For
                End If
            Next
            Return (ret)

        End Get
    End Property

    ''' <summary>
    ''' This merges fTube with rTube across the reducer that is fTube's first out item. rTube is
    ''' taken as the far tube; r.OutItems(0) is only checked to be a tube. Nothing happens unless
    ''' rTube is still in the system's tube list.
    ''' </summary>
    Public Overrides Sub RemoveReducer(ByRef fTube As Tube, ByVal rTube As Tube)

        If fTube.OutItems.Count > 0 Then
            If GetObjectType(fTube.OutItems(0)) = ObjectTypeKeys.レデューサー Then

                If _tubingSystem.Tubes.Contains(rTube.Key) = True Then

                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        ' In 国内 mode, the size texts of the tube about to be removed are cleared
                        ' first.
                        ClearPipeSizeTexts(rTube, False)
                    End If
                    Dim r As Reducer = DirectCast(fTube.OutItems(0), Reducer)
                    If r.OutItems.Count > 0 And TypeOf (r.OutItems(0)) Is Tube Then

                        Dim nextT As Tube = rTube
                        ' The merged tube takes the summed length, for example 3.0 + 2.5 = 5.5.
                        ' The value is assigned only after the size-up flags are reset.
                        Dim len As Double = fTube.Length + nextT.Length

                        '流入管に後ろの管を追加
                        Dim istPin As Integer = 1, iedPin As Integer = nextT.Shape.Vertexes.Count - 1, istep As Integer = 1
                        If nextT.Shape.Vertexes(0).Identical(r.Shape.Pin) = False Then
                            istPin = nextT.Shape.Vertexes.Count - 2
                            iedPin = 0
                            istep = -1
                        End If

                        ' When fTube starts at the reducer pin, each vertex is inserted at index
                        ' 0, so later vertices end up further from fTube's body. Otherwise they
                        ' are appended after fTube's end. In both cases fTube's own vertex at the
                        ' pin stays in place.
                        Dim insertAtStart As Boolean = fTube.Shape.Vertexes.Item(0).Identical(r.Shape.Pin)
                        For i As Integer = istPin To iedPin Step istep
                            If insertAtStart Then
                                fTube.Shape.Vertexes.Insert(0, nextT.Shape.Vertexes.Item(i))
                            Else
                                fTube.Shape.Vertexes.Add(nextT.Shape.Vertexes.Item(i))
                            End If
                        Next
                        fTube.Shape.Refresh()
                        fTube.SizeUpIndex = 0

                        Dim auto As New AutoSizeUp(_root)
                        auto.ResetTubeSizeupSpecialFlag(fTube)
                        fTube.Length = len

                        ' fTube is wired directly to what followed nextT, which bypasses the
                        ' reducer.
                        fTube.OutItems.Clear()
                        fTube.OutItems.Add(nextT.OutItems(0))

                        ' The reducer's shape and object are removed first, then nextT's shape,
                        ' its size text and comment, and finally the tube itself.
                        _tubingSystem.SdoPage.Shapes.Remove(r.Shape, True)
                        _tubingSystem.Reducers.Remove(r)

                        _tubingSystem.SdoPage.Shapes.Remove(nextT.Shape, True)
                        If nextT.SizeText IsNot Nothing Then
                            If _tubingSystem.SdoPage.Shapes.Contains(nextT.SizeText.Shape) Then
                                _tubingSystem.SdoPage.Shapes.Remove(nextT.SizeText.Shape, True)
                            End If
                            _tubingSystem.Comments.Remove(nextT.SizeText)
                        End If

                        _tubingSystem.Tubes.Remove(nextT)

                        ' This loop drops repeated vertices and the middle vertex of any three
                        ' that share an X or a Y. i2 advances only when nothing was removed, so
                        ' whole runs collapse. Example: (0,0),(0,5),(0,10),(4,10) becomes
                        ' (0,0),(0,10),(4,10).
                        Dim sp As SdoShape = fTube.Shape
                        Dim i2 As Integer = 1
                        Do
                            If i2 <= sp.Vertexes.Count - 1 AndAlso sp.Vertexes(i2).Equals(sp.Vertexes(i2 - 1)) Then
                                sp.Vertexes.Remove(i2)
                                sp.Refresh()
                                If TypeOf sp.Tag Is Tube Then DirectCast(sp.Tag, Tube).SizeTextResetFlg = True
                            Else
                                ' The loop stops when no third vertex is left to compare.
                                If i2 + 1 > sp.Vertexes.Count - 1 Then Exit Do
                                If (sp.Vertexes(i2 - 1).X = sp.Vertexes(i2).X And sp.Vertexes(i2).X = sp.Vertexes(i2 + 1).X) _
                                Or (sp.Vertexes(i2 - 1).Y = sp.Vertexes(i2).Y And sp.Vertexes(i2).Y = sp.Vertexes(i2 + 1).Y) Then
                                    sp.Vertexes.Remove(i2)
                                    sp.Refresh()
                                    If TypeOf sp.Tag Is Tube Then DirectCast(sp.Tag, Tube).SizeTextResetFlg = True
                                Else
                                    i2 = i2 + 1
                                End If
                            End If

                        Loop While i2 <= sp.Vertexes.Count - 1

                        ' Branch symbols, connections and the information layer are refreshed
                        ' after the old objects are gone, and the undo buffers are reset last.
                        _tubingSystem.Drawing.RefreshBranch()

                        _tubingSystem.Connection.RefreshConnections()
                        _tubingSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)

                        _tubingSystem.Root.MainWindow.ResetUndoBuffers()


                    End If

                End If
            End If
        End If


    End Sub

#End Region

End Class
End Namespace

' Tidies the polylines of the active page after an edit and then rebuilds the data that depends on
' them. CollectPolygonShapes cuts tube polylines at valve pins, lets CollectPolylineShapes split
' and merge lines whose ends meet, and then drops repeated and in-line vertices, recording each
' change in an undo buffer. AfterEditProcedure then reads the pending _refresh* flags and runs the
' matching rebuilds in a fixed order, clearing each flag, with the result refresh and error check
' last. The remaining members remove comments owned by moved units, bind a new polyline shape to a
' new tube or wire object, remove a line's object and its text comments, and look up a fixed
' indoor unit by division and model name.
Option Strict Off
Option Explicit On


Imports Microsoft.VisualBasic.ControlChars
Imports Belnedex.Utilities
Imports Belnedex.BaseCollections
Imports Belnedex.CadRuntime
Imports Belnedex.DataContainerExtensions
Imports Belnedex.CadRuntimeExtensions
Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjectsExtensions
Imports PpgGlobalModule
Imports Lorvolin.DocumentObjects

Partial Public Class PPGDSSdoWrapper
    Inherits SdoWrapperBase
    
    ''' <summary>
    ''' Normalises the polylines of one layer in three stages: it cuts tubes at valve pins (in 冷媒配管
    ''' mode only), then splits and merges lines through CollectPolylineShapes, and finally strips
    ''' redundant vertices so that each remaining vertex is a real corner.
    ''' </summary>
    Public Overridable Sub CollectPolygonShapes(ByVal shapes As SdoShapeCollection, ByVal layerKey As ReservedLayerKeys, Optional ByVal undoBuffer As SdoUndoBuffer = Nothing, Optional ByVal Floor As Floor = Nothing, Optional ByVal undoCancel As Boolean = False)
        Dim shape, s As SdoShape
        Dim i As Integer
        Dim pPt As SdoPoint
        Dim CutFlg As Boolean
        Dim undo As SdoUndoBuffer
        
        ' Picks the undo buffer in this order: the one passed in, then the page's active buffer,
        ' and if neither exists a new buffer is added, so that every later AddShape call has a
        ' buffer to record into.
        If Not (undoBuffer Is Nothing) Then
            undo = undoBuffer
        Else
            undo = _sdoActivePage.UndoBuffers.ActiveItem
        End If
        If undo Is Nothing Then undo = _sdoActivePage.UndoBuffers.Add()
        
        Dim splitedFlg As Boolean = False
        
        ' Each pass stops at the first split because SplitSdoPolyline changes the shapes
        ' collection being enumerated, so the Do loop starts the scan again from the beginning
        ' until a full pass finds nothing left to cut.
        If _inputMode = InputModeTypes.冷媒配管 Then
            Do
                splitedFlg = False
                ' Tube polylines with fewer than two vertices are collected here and deleted only
                ' after the scan, because removing them inside the For Each would alter the
                ' collection it is walking.
                Dim emptyTube As New List(Of SdoShape)
                
                For Each shape In shapes
                    ' Only accessory images whose object type is 電磁弁 or 安全しゃ断弁キット act as cut
                    ' points; their pin position is the point tested against each tube.
                    If shape.ShapeType = SdoShapeTypes.イメージ AndAlso shape.LayerKey = ReservedLayerKeys.Accessories Then
                        Select Case GetObjectType(shape.Tag)
                            Case ObjectTypeKeys.電磁弁, ObjectTypeKeys.安全しゃ断弁キット
                                pPt = shape.Pin
                                
                                For Each s In shapes
                                    If s.ShapeType = SdoShapeTypes.直角ポリライン AndAlso s.LayerKey = ReservedLayerKeys.Tube Then
                                        CutFlg = False
                                        
                                        ' A polyline with fewer than two vertices has no segment
                                        ' for the pin to lie on, so it is queued for removal and
                                        ' skipped. The Contains check stops it being queued twice
                                        ' across the outer loop.
                                        If s.Vertexes.Count < 2 Then
                                            If Not emptyTube.Contains(s) Then emptyTube.Add(s)
                                            Continue For
                                        End If
                                        
                                        ' A result of zero or more means the pin lies on the
                                        ' polyline. A call that reports CutFlg is excluded, so
                                        ' such a tube is left uncut.
                                        If PointOnSdoPolyline(pPt, s, CutFlg) >= 0 AndAlso Not CutFlg Then
                                            ' The kit flag is passed to SplitSdoPolyline so that
                                            ' it can handle a 安全しゃ断弁キット cut differently from a 電磁弁
                                            ' cut.
                                            Dim isKit As Boolean = GetObjectType(shape.Tag) = ObjectTypeKeys.安全しゃ断弁キット
                                            SplitSdoPolyline(shapes, s, pPt, undo, undoCancel, isKit)
                                            
                                            splitedFlg = True
                                            Exit For
                                        End If
                                    End If
                                Next
                                
                                ' The inner loop has already exited after the split, so this
                                ' leaves the outer loop as well and lets the Do loop restart on
                                ' the changed collection.
                                If splitedFlg Then Exit For
                        End Select
                    End If
                Next
                
                ' Each empty tube is removed both from the system's tube collection and from the
                ' page; the cast assumes that its Tag holds a Tube.
                For Each tempShape As SdoShape In emptyTube
                    _activeSystem.Tubes.Remove(CType(tempShape.Tag, Tube))
                    _sdoActivePage.Shapes.Remove(tempShape, True)
                Next
            Loop While splitedFlg
        End If
        
        ' Merging runs before vertex cleanup, so the cleanup below also sees the joints that are
        ' left where two polylines were combined.
        CollectPolylineShapes(shapes, layerKey, undo, undoCancel)
        
        For Each shape In shapes
            If shape.LayerKey = layerKey AndAlso TypeOf shape Is SdoPolylineShape Then
                
                ' i is the index of the vertex under test, compared against its predecessor at i -
                ' 1 and its successor at i + 1. After a removal, i -= 1 followed by i += 1
                ' re-tests the vertex that has shifted into index i.
                i = 1
                Do Until i > shape.Vertexes.Count - 1
                    ' Removes a vertex that repeats its predecessor, and records an Edit undo
                    ' entry before the change. Example: (0,0),(0,0),(5,0) loses index 1 to give
                    ' (0,0),(5,0); i stays at 1, which is now the last vertex, so the loop ends.
                    If (i <= shape.Vertexes.Count - 1) AndAlso (shape.Vertexes.Item(i).Equals(shape.Vertexes.Item(i - 1))) Then
                        undo.AddShape(SdoUndoActionTypes.Edit, shape.Key, False, False)
                        shape.Vertexes.Remove(i)
                        shape.Refresh()
                        ' Flags the tube so that its size text is placed again, because the vertex
                        ' positions it was laid out against have changed.
                        If TypeOf (shape.Tag) Is Tube Then CType(shape.Tag, Tube).SizeTextResetFlg = True
                        splitedFlg = True
                        i -= 1
                    ElseIf i + 1 = shape.Vertexes.Count Then
                        Exit Do
                    ElseIf shape.Vertexes.Item(i - 1).X = shape.Vertexes.Item(i).X And shape.Vertexes.Item(i).X = shape.Vertexes.Item(i + 1).X Or _
                        shape.Vertexes.Item(i - 1).Y = shape.Vertexes.Item(i).Y And shape.Vertexes.Item(i).Y = shape.Vertexes.Item(i + 1).Y Then
                        undo.AddShape(SdoUndoActionTypes.Edit, shape.Key, False, False)
                        shape.Vertexes.Remove(i)
                        shape.Refresh()
                        If TypeOf (shape.Tag) Is Tube Then CType(shape.Tag, Tube).SizeTextResetFlg = True
                        splitedFlg = True
                        i -= 1
                    End If
                    
                    i += 1
                    
                Loop
            End If
        Next
        
    End Sub
    
    ''' <summary>
    ''' Repeats passes over the polylines of the layer until one full pass neither splits nor merges
    ''' anything, restarting after each change because both operations rewrite the shapes
    ''' collection.
    ''' </summary>
    Public Sub CollectPolylineShapes(ByVal shapes As SdoShapeCollection, ByVal layerKey As ReservedLayerKeys, ByVal undo As SdoUndoBuffer, ByVal undoCancel As Boolean)
        Dim shape, s, cShape As SdoShape
        Dim h As Integer
        Dim pPt As SdoPoint
        Dim CutFlg As Boolean
        
        Dim combinedFlg As Boolean = False
        Do
            combinedFlg = False
            For Each shape In shapes
                If shape.LayerKey = layerKey AndAlso TypeOf shape Is SdoPolylineShape Then
                    
                    ' h = 0 tests the first vertex and h = 1 tests the last, so both free ends of
                    ' each polyline are considered.
                    For h = 0 To 1
                        Dim cShapeCount As Integer = 0
                        cShape = Nothing
                        CutFlg = False
                        pPt = If(h = 0, shape.Vertexes.Item(0), shape.Vertexes.Item(shape.Vertexes.Count - 1))
                        
                        For Each s In shapes
                            ' Candidates are the other polylines on the same layer; the shape is
                            ' never compared with itself.
                            If s.LayerKey = layerKey AndAlso TypeOf s Is SdoPolylineShape AndAlso s IsNot shape Then
                                ' An end that touches the body of another line (a T junction)
                                ' splits that line at the point. AndAlso keeps SplitSdoPolyline
                                ' from being called unless the point test passes and CutFlg is not
                                ' reported.
                                If PointOnSdoPolyline(pPt, s, CutFlg) >= 0 AndAlso Not CutFlg AndAlso SplitSdoPolyline(shapes, s, pPt, undo, undoCancel, False) Then
                                    ' The split tube object keeps its valve and kit connection
                                    ' flags and its SizeUpIndex cleared. AfterEditProcedure later
                                    ' puts back any non-zero ManualSizeUpIndex.
                                    If TypeOf s.Tag Is Tube Then
                                        Dim tube As Tube = CType(s.Tag, Tube)
                                        tube.RAPValveConnected = False
                                        tube.BallValveConnected = False
                                        tube.EEEValveConnected = False
                                        tube.SizeUpIndex = 0
                                        tube.CleanlessPipingKitConnected = False
                                    End If
                                    combinedFlg = True
                                    Exit For
                                    
                                ElseIf (pPt.Identical(s.Vertexes.Item(0)) Or pPt.Identical(s.Vertexes.Item(s.Vertexes.Count - 1))) Then
                                    cShapeCount += 1
                                    cShape = s
                                End If
                                
                            End If
                        Next
                        If combinedFlg Then Exit For
                        
                        ' Merging happens only when exactly one other line ends here. Two or more
                        ' contacts mean a junction, for example three lines meeting at one point
                        ' give cShapeCount = 2, and nothing is merged.
                        If cShapeCount = 1 Then
                            
                            If _inputMode = InputModeTypes.冷媒配管 Then
                                ' In 冷媒配管 mode, an accessory image at the joint whose Tag is a
                                ' SolenoidValve, Reducer or SafetyShutoffValveKit leaves the two
                                ' tubes separate through the empty branch below. Otherwise they
                                ' are merged.
                                Dim accShape As SdoShape = SearchSdoShapeEx(_sdoActivePage, pPt, ReservedLayerKeys.Accessories, SdoShapeTypes.イメージ, Nothing)
                                If Not (accShape Is Nothing) AndAlso (TypeOf accShape.Tag Is SolenoidValve Or TypeOf accShape.Tag Is Reducer Or TypeOf accShape.Tag Is SafetyShutoffValveKit) Then
                                ElseIf CombineSdoPolyline(shapes, shape, cShape, undo, False) Then
                                    combinedFlg = True
                                    Exit For
                                End If
                                
                            ElseIf _inputMode = InputModeTypes.操作配線 Then
                                ' In 操作配線 mode, both lines must reach pPt with an axis-aligned end
                                ' segment, meaning the end vertex shares X or Y with its
                                ' neighbour, before they may be merged.
                                Dim combinableFlg As Boolean = True
                                
                                Dim workList As New List(Of SdoShape)
                                workList.Add(shape)
                                workList.Add(cShape)
                                
                                For Each a As SdoShape In workList
                                    ' Checks which end of a touches pPt and tests that end's
                                    ' segment. Either branch needs at least two vertices.
                                    If pPt.Identical(a.Vertexes.Item(0)) Then
                                        If a.Vertexes.Item(0).X = a.Vertexes.Item(1).X Or a.Vertexes.Item(0).Y = a.Vertexes.Item(1).Y Then Continue For
                                        combinableFlg = False
                                        Exit For
                                    Else
                                        If a.Vertexes.Item(a.Vertexes.Count - 1).X = a.Vertexes.Item(a.Vertexes.Count - 2).X Or _
                                            a.Vertexes.Item(a.Vertexes.Count - 1).Y = a.Vertexes.Item(a.Vertexes.Count - 2).Y Then Continue For
                                        combinableFlg = False
                                        Exit For
                                    End If
                                Next
                                
                                If combinableFlg AndAlso CombineSdoPolyline(shapes, shape, cShape, undo, False) Then
                                    combinedFlg = True
                                    Exit For
                                End If
                                
                            ElseIf _inputMode = InputModeTypes.電源配線 Then
                                ' Only 電源配線 mode passes undoCancel through to CombineSdoPolyline;
                                ' the other modes always pass False.
                                If CombineSdoPolyline(shapes, shape, cShape, undo, undoCancel) Then
                                    combinedFlg = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    ' Leaves the outer loop after a change so that the Do loop restarts with a
                    ' fresh enumeration.
                    If combinedFlg Then Exit For
                End If
            Next
        Loop While combinedFlg
        
    End Sub
    
    ''' <summary>
    ''' Runs the pending rebuilds after an edit, using the _refresh* flags set elsewhere in the
    ''' class. Each flag is cleared once its work is done, so every pending change is handled once.
    ''' </summary>
    Public Overridable Sub AfterEditProcedure(Optional ByVal allInputMode As Boolean = False, Optional ByVal ts As TubingSystem = Nothing, Optional ByVal undoBuffer As SdoUndoBuffer = Nothing)
        ' Or evaluates all three operands, so _root must not be Nothing when this method is
        ' called.
        If _activeSystem Is Nothing Or _sdoActivePage Is Nothing Or _root.ActiveDocument Is Nothing Then
            Exit Sub
        End If
        
        Dim controlWireAutoArranged As Boolean
        
        ' The tubing rebuilds run in 冷媒配管 mode, or for every mode when allInputMode is True.
        ' Branches and connections are refreshed before the RAP valve, the kit, model numbers and
        ' accessories that are generated from them.
        If _inputMode = InputModeTypes.冷媒配管 Or allInputMode Then
            If _refreshBranch Then
                _activeSystem.Drawing.RefreshBranch()
                _refreshBranch = False
            End If
            
            If _refreshConnection Then
                _activeSystem.Connection.RefreshConnections()
                _refreshConnection = False
            End If
            If _refreshAutoRAPValve Then
                _activeSystem.Drawing.AutoCreateRAPValve()
                _refreshAutoRAPValve = False
            End If
            ' Cleanless piping kits are generated automatically only in 国内 application mode.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                If _refreshCleanlessPipingKit Then
                    _activeSystem.Drawing.AutoCreateCleanlessPipingKit()
                    _refreshCleanlessPipingKit = False
                End If
            End If
            
            If _refreshMainTubeSizeUp Then
                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                    For Each iu As IndoorUnit In _activeSystem.IndoorUnits
                        Dim a = iu.InItems.Count
                    Next
                End If
                _refreshMainTubeSizeUp = False
            End If
            
            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                If _refreshIndoorUnitValueSizeUp Then
                    _refreshIndoorUnitValueSizeUp = False
                End If
            End If
            
            If _refreshModelName Then
                _activeSystem.Drawing.RefreshModelNumbers()
                _refreshModelName = False
            End If
            If _root.HRBoxSupported AndAlso _refreshHRBoxConnectTube Then
                _refreshHRBoxConnectTube = False
            End If
            If _refreshGenerateAccessories Then
                _activeSystem.Drawing.GenerateTubingAccessories()
                _refreshGenerateAccessories = False
            End If
        End If
        
        ' Control-wire grouping is always run. When it rearranges wires, the control-wire drawing
        ' is refreshed even outside 操作配線 mode.
        controlWireAutoArranged = _activeSystem.AutoControlWireGrouping()
        
        If _inputMode = InputModeTypes.操作配線 Or allInputMode Or controlWireAutoArranged Then
            _activeSystem.Drawing.RefreshControlWire()
            _activeSystem.Drawing.RefreshControlWiringDecoration()
        End If
        
        ' Power wiring exists only in 国内 mode. There the connections are rebuilt for 電源配線 or
        ' allInputMode, while breaker capacity and decoration are refreshed after every edit.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            If _inputMode = InputModeTypes.電源配線 Or allInputMode Then
                _activeSystem.Connection.RefreshPowerSupplyWiringConnection()
            End If
            _activeSystem.RefreshELBandPowerSwitchCapacity()
            _activeSystem.Drawing.RefreshPowerSupplyWiringDecoration()
        End If
        
        If _root.RenewalSupported Then
            _activeSystem.TubeJudgement()
        End If
        
        ' Restores a manual size-up where the automatic index is zero, for example SizeUpIndex 0
        ' and ManualSizeUpIndex 2 give 2. A non-zero SizeUpIndex, such as one set elsewhere, is
        ' kept.
        If _activeSystem.Tubes IsNot Nothing Then
            For Each t As Tube In _activeSystem.Tubes
                If t.SizeUpIndex = 0 AndAlso t.ManualSizeUpIndex <> 0 Then
                    t.SizeUpIndex = t.ManualSizeUpIndex
                End If
            Next
        End If
        
        ' These refreshes draw on the tube, wire and model data updated above, so they come after
        ' it.
        _activeSystem.Drawing.RefreshInformationLayer(SdoWrapperActionModeKeys.Normal)
        _activeSystem.Drawing.RefreshGroupControlWires()
        _activeSystem.UpdateSystemBorder()
        
        If _sdoActivePage IsNot Nothing Then
            CollectShapeOrder(_sdoActivePage.Shapes)
        End If
        
        ' The result refresh and the error check run last so that they see the fully rebuilt
        ' drawing.
        If _refreshResult Then
            _activeSystem.RefreshResult()
            _refreshResult = False
        End If
        
        If _refreshErrorList Then
            _activeSystem.ErrorCheck(ErrorCheckRangeKeys.All)
            _refreshErrorList = False
        End If
        
        ' A reducer kept for undo is released once it has both inbound and outbound items. For the
        ' main reducer the information layer is also redrawn first.
        If _forDeltaLUndoReducer IsNot Nothing AndAlso _forDeltaLUndoReducer.InItems.Count > 0 AndAlso _forDeltaLUndoReducer.OutItems.Count > 0 Then
            _forDeltaLUndoReducer = Nothing
        End If
        
        If _forMainUndoReducer IsNot Nothing AndAlso _forMainUndoReducer.InItems.Count > 0 AndAlso _forMainUndoReducer.OutItems.Count > 0 Then
            _activeSystem.Drawing.RefreshInformationLayer(SdoWrapperActionModeKeys.Normal)
            _forMainUndoReducer = Nothing
        End If
        
    End Sub
    
    ''' <summary>
    ''' Removes the model-number, drawing-number and room-name comments attached to units whose
    ''' shapes appear in the event. Comments that are themselves among those shapes were moved with
    ''' their unit and are kept.
    ''' </summary>
    Protected Overridable Sub DeleteMovedUnitComment(ByVal e As SdoShapesEventArgs)
        Dim x As Comment
        
        Dim dmcList As New List(Of Comment)
        Dim doList As New List(Of OutdoorUnit)
        Dim diList As New List(Of IndoorUnit)
        Dim dcList As New List(Of ControllerAdaptor)
        ' Sorts the event's shapes by the type of their Tag into four lists; the cast assumes
        ' ShapeList is a List(Of SdoShape).
        For Each s As SdoShape In CType(e.ShapeList, List(Of SdoShape))
            If TypeOf s.Tag Is Comment Then dmcList.Add(CType(s.Tag, Comment))
            If TypeOf s.Tag Is OutdoorUnit Then doList.Add(CType(s.Tag, OutdoorUnit))
            If TypeOf s.Tag Is IndoorUnit Then diList.Add(CType(s.Tag, IndoorUnit))
            If TypeOf s.Tag Is ControllerAdaptor Then dcList.Add(CType(s.Tag, ControllerAdaptor))
        Next
        
        For Each ou As OutdoorUnit In _activeSystem.OutdoorUnits
            ' Only placed units (those with both a shape and a master) are considered, and only
            ' those in the event list. And evaluates both tests.
            If ou.Shape IsNot Nothing And ou.Master IsNot Nothing Then
                If doList.Contains(ou) Then
                    Dim commentModelNumber As Comment = Nothing
                    Dim commentDrawingNumber As Comment = Nothing
                    ' Searches the system comments for the ones this unit owns, matching by status
                    ' and by owner reference, and stops once both kinds are found.
                    For Each x In _activeSystem.Comments
                        If Not dmcList.Contains(x) Then
                            Select Case x.Status
                                Case CommentStatusKeys.OU_DrawingNo
                                    If x.OwnerObject Is ou Then commentDrawingNumber = x
                                Case CommentStatusKeys.OU_ModelNumber
                                    If x.OwnerObject Is ou Then commentModelNumber = x
                            End Select
                            If commentDrawingNumber IsNot Nothing And commentModelNumber IsNot Nothing Then Exit For
                        End If
                    Next
                    ' Each found comment is removed twice: its shape from the page with True, and
                    ' its object from the system's Comments collection.
                    If commentDrawingNumber IsNot Nothing Then
                        _activeSystem.SdoPage.Shapes.Remove(CType(commentDrawingNumber.Shape, SdoShape), True)
                        _activeSystem.Comments.Remove(commentDrawingNumber)
                        commentDrawingNumber = Nothing
                    End If
                    If commentModelNumber IsNot Nothing Then
                        _activeSystem.SdoPage.Shapes.Remove(CType(commentModelNumber.Shape, SdoShape), True)
                        _activeSystem.Comments.Remove(commentModelNumber)
                        commentModelNumber = Nothing
                    End If
                End If
            End If
        Next
        
        ' Indoor units have three comment kinds (room name, drawing number and model number), and
        ' the search ends early only when all three are found.
        For Each iu As IndoorUnit In _activeSystem.IndoorUnits
            If iu.Shape IsNot Nothing And iu.Master IsNot Nothing Then
                If diList.Contains(iu) Then
                    Dim commentModelNumber As Comment = Nothing
                    Dim commentRoomName As Comment = Nothing
                    Dim commentDrawingNumber As Comment = Nothing
                    For Each x In _activeSystem.Comments
                        If Not dmcList.Contains(x) Then
                            Select Case x.Status
                                Case CommentStatusKeys.IU_RoomName
                                    If x.OwnerObject Is iu Then commentRoomName = x
                                Case CommentStatusKeys.IU_DrawingNo
                                    If x.OwnerObject Is iu Then commentDrawingNumber = x
                                Case CommentStatusKeys.IU_ModelNumber
                                    If x.OwnerObject Is iu Then commentModelNumber = x
                            End Select
                            If commentDrawingNumber IsNot Nothing And commentRoomName IsNot Nothing And commentModelNumber IsNot Nothing Then Exit For
                        End If
                    Next
                    If commentRoomName IsNot Nothing Then
                        _activeSystem.SdoPage.Shapes.Remove(CType(commentRoomName.Shape, SdoShape), True)
                        _activeSystem.Comments.Remove(commentRoomName)
                        commentRoomName = Nothing
                    End If
                    If commentDrawingNumber IsNot Nothing Then
                        _activeSystem.SdoPage.Shapes.Remove(CType(commentDrawingNumber.Shape, SdoShape), True)
                        _activeSystem.Comments.Remove(commentDrawingNumber)
                        commentDrawingNumber = Nothing
                    End If
                    If commentModelNumber IsNot Nothing Then
                        _activeSystem.SdoPage.Shapes.Remove(CType(commentModelNumber.Shape, SdoShape), True)
                        _activeSystem.Comments.Remove(commentModelNumber)
                        commentModelNumber = Nothing
                    End If
                End If
            End If
        Next
        
        ' Controller adaptors carry only a model-number comment, so the search stops at the first
        ' match.
        For Each ct As ControllerAdaptor In _activeSystem.ControllerAdaptors
            If ct.Shape IsNot Nothing AndAlso ct.Master IsNot Nothing Then
                If dcList.Contains(ct) Then
                    Dim commentModelNumber As Comment = Nothing
                    For Each x In _activeSystem.Comments
                        If Not dmcList.Contains(x) Then
                            Select Case x.Status
                                Case CommentStatusKeys.Adaptor_ModelNumber
                                    If x.OwnerObject Is ct Then commentModelNumber = x
                            End Select
                            If commentModelNumber IsNot Nothing Then Exit For
                        End If
                    Next
                    If commentModelNumber IsNot Nothing Then
                        _activeSystem.SdoPage.Shapes.Remove(CType(commentModelNumber.Shape, SdoShape), True)
                        _activeSystem.Comments.Remove(commentModelNumber)
                        commentModelNumber = Nothing
                    End If
                End If
            End If
        Next
    End Sub
    
    ''' <summary>
    ''' Creates a tube in the active system and links it both ways with the shape: the shape's Tag
    ''' points to the tube and the tube's Shape points to the shape. CType throws if the shape is
    ''' not an SdoPolylineShape.
    ''' </summary>
    Public Overridable Function AddTubeByShape(ByVal shape As SdoShape) As Tube
        Dim t As Tube = _activeSystem.Tubes.Add()
        shape.Tag = t
        t.Shape = CType(shape, SdoPolylineShape)
        Return t
    End Function
    
    ''' <summary>
    ''' Same two-way binding as AddTubeByShape, but for a new control wire.
    ''' </summary>
    Public Function AddControlWireByShape(ByVal shape As SdoShape) As ControlWire
        Dim c As ControlWire = _activeSystem.ControlWires.Add()
        shape.Tag = c
        c.Shape = CType(shape, SdoPolylineShape)
        Return c
    End Function
    
    ''' <summary>
    ''' Same two-way binding as AddTubeByShape, but for a new power wire.
    ''' </summary>
    Public Function AddPowerSupplyWireByShape(ByVal shape As SdoShape) As PowerWire
        Dim w As PowerWire = _activeSystem.PowerWires.Add()
        shape.Tag = w
        w.Shape = CType(shape, SdoPolylineShape)
        Return w
    End Function
    
    ''' <summary>
    ''' Removes the model object behind a line shape, chosen by the object type of its Tag, but
    ''' leaves the shape itself in place. A shape with no Tag is ignored.
    ''' </summary>
    Public Overridable Sub RemoveLineWithConnectedObjects(ByVal shape As SdoShape)
        If shape.Tag IsNot Nothing Then
            Select Case GetObjectType(shape.Tag)
                Case ObjectTypeKeys.配管
                    Dim t As Tube = CType(shape.Tag, Tube)
                    ' Each removal is guarded by a Contains check on its key, so an object or text
                    ' that is already gone is skipped instead of being removed a second time.
                    If _activeSystem.Tubes.Contains(t.Key) Then _activeSystem.Tubes.Remove(t.Key)
                    
                    ' A tube can own up to four text comments (size, gas size, liquid size and
                    ' discharge). Each is taken off the page and out of Comments by the same
                    ' guarded pattern.
                    If t.SizeText IsNot Nothing Then
                        If _activeSystem.Comments.Contains(t.SizeText.Key) Then
                            If _activeSystem.SdoPage.Shapes.Contains(CType(t.SizeText.Shape, SdoShape)) Then _activeSystem.SdoPage.Shapes.Remove(CType(t.SizeText.Shape, SdoShape), True)
                            _activeSystem.Comments.Remove(t.SizeText.Key)
                        End If
                    End If
                    
                    If t.GazSizeText IsNot Nothing Then
                        If _activeSystem.Comments.Contains(t.GazSizeText.Key) Then
                            If _activeSystem.SdoPage.Shapes.Contains(CType(t.GazSizeText.Shape, SdoShape)) Then _activeSystem.SdoPage.Shapes.Remove(CType(t.GazSizeText.Shape, SdoShape), True)
                            _activeSystem.Comments.Remove(t.GazSizeText.Key)
                        End If
                    End If
                    
                    If t.LiquidSizeText IsNot Nothing Then
                        If _activeSystem.Comments.Contains(t.LiquidSizeText.Key) Then
                            If _activeSystem.SdoPage.Shapes.Contains(CType(t.LiquidSizeText.Shape, SdoShape)) Then _activeSystem.SdoPage.Shapes.Remove(CType(t.LiquidSizeText.Shape, SdoShape), True)
                            _activeSystem.Comments.Remove(t.LiquidSizeText.Key)
                        End If
                    End If
                    
                    If t.DischargeText IsNot Nothing Then
                        If _activeSystem.Comments.Contains(t.DischargeText.Key) Then
                            If _activeSystem.SdoPage.Shapes.Contains(CType(t.DischargeText.Shape, SdoShape)) Then _activeSystem.SdoPage.Shapes.Remove(CType(t.DischargeText.Shape, SdoShape), True)
                            _activeSystem.Comments.Remove(t.DischargeText.Key)
                        End If
                    End If
                    
                Case ObjectTypeKeys.操作配線
                    Dim c As ControlWire = CType(shape.Tag, ControlWire)
                    If _activeSystem.ControlWires.Contains(c.Key) Then _activeSystem.ControlWires.Remove(c.Key)
                    
                Case ObjectTypeKeys.リンク配線
                    Dim l As LinkSystem = CType(shape.Tag, LinkSystem)
                    ' Removing a link system renumbers the remaining link systems, and in 海外版 mode
                    ' it also refreshes the system addresses.
                    If _activeSystem.LinkSystems.Contains(l.Key) Then
                        _activeSystem.LinkSystems.Remove(l.Key)
                        _root.ActiveDocument.RefreshLinkSystemNumbers()
                        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            _root.ActiveDocument.RefreshSystemAddress()
                        End If
                    End If
                    
                Case ObjectTypeKeys.電源配線
                    ' Power wires are removed only when power wiring is supported; otherwise the
                    ' Tag is left as it is.
                    If _root.PowerWiringSupported Then
                        Dim w As PowerWire = CType(shape.Tag, PowerWire)
                        If _activeSystem.PowerWires.Contains(w.Key) Then
                            _activeSystem.PowerWires.Remove(w.Key)
                        End If
                    End If
            End Select
        End If
    End Sub
    
    ''' <summary>
    ''' Returns the first fixed indoor unit whose model name equals iuModelName and whose division
    ''' lists ouDivisionKey among its outdoor divisions, or Nothing when no unit matches. Every
    ''' indoor unit is scanned once for each matching division.
    ''' </summary>
    Protected Function IndoorUnitChangeCheck(ByVal ouDivisionKey As Integer, ByVal iuModelName As String) As FixedDataObjects.FixedIndoorUnit
        For Each iuDiv As FixedDataObjects.FixedIndoorUnitDivision In FixedDataObjects.FixedDatas.IndoorUnitDivisons
            If iuDiv.OutdoorUnitDivisions.ContainsKey(ouDivisionKey) Then
                For Each iu As FixedDataObjects.FixedIndoorUnit In FixedDataObjects.FixedDatas.IndoorUnits
                    If iu.DivisionKey = iuDiv.Key Then
                        If iuModelName = iu.ModelName Then
                            Return iu
                        End If
                    End If
                Next
            End If
        Next
        
        Return Nothing
        
    End Function
    
    Protected Overridable Sub AutoCreateUnitConnectTube(ByVal shapes As SdoShapeList)
        
    End Sub
    
End Class

' Starts interactive placement of equipment and accessory shapes on the active drawing page of the
' active system. StartUserShapeMode classifies the object it receives (a fixed-data unit, valve,
' header or HR box, or a ShapeTagItem from a palette) and picks an image key, target layer and
' input mode. It also decides whether the paste may repeat and whether the pasted shape may be
' moved. Fixed outdoor and indoor units are then routed to SetStencilActionMode, which builds
' their shapes through the document's ScreenUnitShapeManager; other items are built locally and
' handed to the active page's SetPasteAction. Both paths read _activeSystem, _root and the active
' page, and the two polyline helpers test whether a point coincides with connection points or lies
' on a polyline vertex or segment.
Option Strict On

Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects

Partial Public Class PPGDSSdoWrapper_Drawing
    Inherits PPGDSSdoWrapper

#Region "コントロールの追加"
    ''' <summary>
    ''' Prepares one placement session from baseObject. The locals below are defaults that the type
    ''' branches override: the paste continues, the pasted shapes may be moved, repeated pastes are
    ''' offset by 3000 on each axis, and shapes go on the Unit layer. imgKey stays empty when
    ''' nothing placeable is recognised; that later selects the multi-shape branch, or nothing
    ''' happens at all.
    ''' </summary>
    Public Overrides Sub StartUserShapeMode(ByVal baseObject As Object)
        Dim imgKey As String = ""
        Dim objType As ObjectTypeKeys = ObjectTypeKeys.None
        Dim isMove As Boolean = True
        Dim isPasteContinue As Boolean = True
        Dim offsetX As Double = 3000
        Dim offsetY As Double = 3000
        Dim layerKey As ReservedLayerKeys = ReservedLayerKeys.Unit
        Dim newInputMode As InputModeTypes = InputModeTypes.None
        Dim isFixedObject As Boolean = False

        ' Collects the shapes to paste without binding them to a page; they are copied into a
        ' page-bound collection just before SetPasteAction. It stays empty for units placed
        ' through SetStencilActionMode, so the paste blocks at the end then do nothing.
        Dim allPasteShapes As New SdoShapeCollection(Nothing)
        Dim groupShape As SdoShape = Nothing

        ' Only these fixed-data types are recognised. Any other object that is not a ShapeTagItem
        ' keeps every default, so objType stays None, the input mode is unchanged and nothing is
        ' pasted.
        If baseObject IsNot Nothing AndAlso (TypeOf baseObject Is FixedDataObjects.FixedOutdoorUnitDivision OrElse _
                 TypeOf baseObject Is FixedDataObjects.FixedOutdoorUnit OrElse _
                 TypeOf baseObject Is FixedDataObjects.FixedIndoorUnit OrElse _
                 TypeOf baseObject Is FixedDataObjects.FixedIndoorUnitDivision OrElse _
                 TypeOf baseObject Is FixedDataObjects.FixedHeaderJoint OrElse _
                 TypeOf baseObject Is FixedDataObjects.FixedSolenoidValve OrElse _
                 TypeOf baseObject Is FixedDataObjects.FixedCompoundSolenoidValve OrElse _
                 TypeOf baseObject Is FixedDataObjects.FixedIceThermalStorageUnit OrElse _
                 TypeOf baseObject Is FixedDataObjects.FixedSafetyShutoffValveKit OrElse _
                 TypeOf baseObject Is FixedDataObjects.FixedHRBox) Then
            If TypeOf baseObject Is FixedDataObjects.FixedOutdoorUnitDivision Then
                Dim fse As FixedDataObjects.FixedOutdoorUnitDivision = CType(baseObject, FixedDataObjects.FixedOutdoorUnitDivision)
                ' A division flagged SetFlg gets no image key and no object type here, so it
                ' starts no paste; the count limit below still runs.
                If Not fse.SetFlg Then
                    imgKey = fse.CadImageName
                    isFixedObject = True
                    objType = ObjectTypeKeys.室外機
                End If
                ' Limits repeated placement. With units already in the system, the system's
                ' MaxOutdoorUnits applies: if it is 3 and 2 units exist, 2 + 1 >= 3, so the unit
                ' about to be placed is the last one and the paste neither continues nor moves.
                ' With 1 unit existing, 2 < 3 and repetition stays on. An empty system falls back
                ' to the division's own maximum, where only a maximum of 1 stops repetition.
                If _activeSystem.OutdoorUnits.Count > 0 Then
                    If _activeSystem.OutdoorUnits.Count + 1 >= _activeSystem.MaxOutdoorUnits Then
                        isPasteContinue = False
                        isMove = False
                    End If
                Else
                    If fse.MaxOutdoorUnits = 1 Then
                        isPasteContinue = False
                        isMove = False
                    End If
                End If
            ElseIf TypeOf baseObject Is FixedDataObjects.FixedOutdoorUnit Then
                Dim fse As FixedDataObjects.FixedOutdoorUnit = CType(baseObject, FixedDataObjects.FixedOutdoorUnit)
                imgKey = fse.CadImageName
                isFixedObject = True
                objType = ObjectTypeKeys.室外機

                If _activeSystem.OutdoorUnits.Count > 0 Then
                    Dim maxCount As Integer = _activeSystem.MaxOutdoorUnits

                    If _activeSystem.OutdoorUnits.Count + 1 >= maxCount Then
                        isPasteContinue = False
                        isMove = False
                    End If
                Else
                    ' For the first unit, the division's maximum is the default, replaced by the
                    ' unit's own MaxOutdoorUnits when that is positive. For example, division 4
                    ' with unit 0 keeps 4, while unit 1 gives 1 and stops repetition.
                    Dim maxCount As Integer = fse.Division.MaxOutdoorUnits

                    If fse.MaxOutdoorUnits > 0 Then
                        maxCount = fse.MaxOutdoorUnits
                    End If

                    If maxCount = 1 Then
                        isPasteContinue = False
                        isMove = False
                    End If
                End If
            ElseIf TypeOf baseObject Is FixedDataObjects.FixedIndoorUnitDivision Then
                Dim fse As FixedDataObjects.FixedIndoorUnitDivision = CType(baseObject, FixedDataObjects.FixedIndoorUnitDivision)
                imgKey = fse.CadImageName
                isFixedObject = True
                objType = ObjectTypeKeys.室内機
                ' The indoor limit is read from the master of the system's typical outdoor unit;
                ' one placed from its series has no master and sets no limit. It uses the same
                ' Count + 1 rule as outdoor units.
                If _activeSystem.OutdoorUnits.Typical.Master IsNot Nothing AndAlso _activeSystem.IndoorUnits.Count + 1 >= _activeSystem.OutdoorUnits.Typical.Master.MaxIndoorUnits Then
                    isPasteContinue = False
                    isMove = False
                End If
            ElseIf TypeOf baseObject Is FixedDataObjects.FixedIndoorUnit Then
                Dim fse As FixedDataObjects.FixedIndoorUnit = CType(baseObject, FixedDataObjects.FixedIndoorUnit)
                imgKey = fse.CadImageName
                isFixedObject = True
                objType = ObjectTypeKeys.室内機
                If _activeSystem.OutdoorUnits.Typical.Master IsNot Nothing AndAlso _activeSystem.IndoorUnits.Count + 1 >= _activeSystem.OutdoorUnits.Typical.Master.MaxIndoorUnits Then
                    isPasteContinue = False
                    isMove = False
                End If
            ElseIf TypeOf baseObject Is FixedDataObjects.FixedIceThermalStorageUnit Then
                Dim fse As FixedDataObjects.FixedIceThermalStorageUnit = CType(baseObject, FixedDataObjects.FixedIceThermalStorageUnit)
                ' Ice thermal storage units never paste continuously. The count check below only
                ' decides whether the shape may still be moved, comparing against the number the
                ' typical outdoor unit's master needs.
                imgKey = fse.ImageKey
                objType = ObjectTypeKeys.氷蓄熱ユニット
                isPasteContinue = False
                If _activeSystem.IceThermalStorageUnits.Count + 1 >= _activeSystem.OutdoorUnits.Typical.Master.NeedIceThermalUnits Then
                    isPasteContinue = False
                    isMove = False
                End If
            ElseIf TypeOf baseObject Is FixedDataObjects.FixedHeaderJoint Then
                ' Headers go on the accessories layer with no horizontal offset and without
                ' moving, but unlike the valves below they keep continuous pasting.
                imgKey = "header_single"
                objType = ObjectTypeKeys.ヘッダー
                offsetX = 0
                isMove = False
                layerKey = ReservedLayerKeys.Accessories
            ElseIf TypeOf baseObject Is FixedDataObjects.FixedSolenoidValve Then
                imgKey = "solenoid_valve"
                objType = ObjectTypeKeys.電磁弁
                isPasteContinue = False
                isMove = False
                layerKey = ReservedLayerKeys.Accessories
            ElseIf TypeOf baseObject Is FixedDataObjects.FixedCompoundSolenoidValve Then
                imgKey = "compound_solenoid_valve"
                objType = ObjectTypeKeys.集合電磁弁
                isPasteContinue = False
                isMove = False
                layerKey = ReservedLayerKeys.Accessories
            ElseIf TypeOf baseObject Is FixedDataObjects.FixedSafetyShutoffValveKit Then
                imgKey = "safety_shutoff_valve_kit"
                objType = ObjectTypeKeys.安全しゃ断弁キット
                isPasteContinue = False
                isMove = False
                layerKey = ReservedLayerKeys.Accessories
            ElseIf TypeOf baseObject Is FixedDataObjects.FixedHRBox Then
                ' Without HR box support every setting keeps its default and imgKey stays empty,
                ' so nothing is placed. A port count other than 4, 6 or 8 also leaves imgKey
                ' empty.
                If _root.HRBoxSupported Then
                    Dim setObj As FixedDataObjects.FixedHRBox = CType(baseObject, FixedDataObjects.FixedHRBox)
                    Select Case setObj.IndoorUnits
                        Case 4
                            imgKey = "hrbox_4port"
                        Case 6
                            imgKey = "hrbox_6port"
                        Case 8
                            imgKey = "hrbox_8port"
                    End Select
                    objType = ObjectTypeKeys.HRBox
                    isPasteContinue = False
                    isMove = False
                    layerKey = ReservedLayerKeys.Accessories
                End If
            End If
        ElseIf TypeOf baseObject Is PpgGlobalModule.ShapeTagItem Then
            ' Palette items all start on the accessories layer and paste once without moving. The
            ' cases below set the image key and, for tube accessories, the layer; controller and
            ' power-switch types have their layer replaced again after this block.
            Dim fse As ShapeTagItem = CType(baseObject, ShapeTagItem)
            objType = fse.ItemType
            layerKey = ReservedLayerKeys.Accessories
            isPasteContinue = False
            isMove = False

            Select Case fse.ItemType
                Case ObjectTypeKeys.立上り立下がり
                    ' Riser symbols are built as a group on a scratch page. The group goes first
                    ' in allPasteShapes, then each child looked up by its key on that page, and
                    ' the scratch page is disposed once they are collected. No imgKey is set, so
                    ' these shapes are pasted by the multi-selection branch at the end, using the
                    ' group's pin.
                    Dim wPage As New SdoPage(_sdo)
                    groupShape = CType(_root.MainWindow.SdoWrapper.CreateSimbolShapes(wPage, ObjectTypeKeys.立上り立下がり, New SdoPoint(0, 0), 0, ReservedLayerKeys.Accessories), SdoGroupShape)
                    allPasteShapes.Add(groupShape)
                    For cc As Integer = 0 To groupShape.ChildShapeKeys.Count - 1
                        allPasteShapes.Add(wPage.Shapes.Item(groupShape.ChildShapeKeys.Item(cc)))
                    Next
                    wPage.Dispose()
                Case ObjectTypeKeys.ライザー
                    Dim wPage As New SdoPage(_sdo)
                    groupShape = CType(_root.MainWindow.SdoWrapper.CreateSimbolShapes(wPage, ObjectTypeKeys.ライザー, New SdoPoint(0, 0), 0, ReservedLayerKeys.Accessories), SdoGroupShape)
                    allPasteShapes.Add(groupShape)
                    For cc As Integer = 0 To groupShape.ChildShapeKeys.Count - 1
                        allPasteShapes.Add(wPage.Shapes.Item(groupShape.ChildShapeKeys.Item(cc)))
                    Next
                    wPage.Dispose()
                Case ObjectTypeKeys.ヘッダー
                    ' A palette header with Count 2 uses the double image; any other count,
                    ' including 0, gets the single one.
                    If fse.Count = 2 Then
                        imgKey = "header_double"
                    Else
                        imgKey = "header_single"
                    End If
                Case ObjectTypeKeys.トリプル
                    ' Only one triple branch is allowed per system. If one exists, the warning
                    ' with text id 5014 is shown and the method returns before any input mode
                    ' change. Count picks the orientation, with 0 treated like 1 (left).
                    If _activeSystem.TripleBranches.Count > 0 Then
                        MessageBox.Show(_root.TextManager.GetText(5014), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                    Select Case fse.Count
                        Case 0, 1
                            imgKey = "triple_left"
                        Case 2
                            imgKey = "triple_top"
                        Case 3
                            imgKey = "triple_right"
                        Case 4
                            imgKey = "triple_bottom"
                    End Select
                Case ObjectTypeKeys.ボールバルブ
                    imgKey = "ballvalve_h"
                    layerKey = ReservedLayerKeys.TubeAccessories
                Case ObjectTypeKeys.ガス管弁キット
                    imgKey = "rap_valve"
                    layerKey = ReservedLayerKeys.TubeAccessories
                Case ObjectTypeKeys.レデューサー
                    imgKey = "reducer_left"
                Case ObjectTypeKeys.インテリジェントコントローラ
                    imgKey = "intelligent_controller"
                Case ObjectTypeKeys.マルチコントローラ, ObjectTypeKeys.ONOFF集中コントローラ
                    If fse.ItemType = ObjectTypeKeys.マルチコントローラ Then
                        imgKey = "multi_controller"
                    Else
                        imgKey = "onoff_controller"
                    End If
                Case ObjectTypeKeys.システムコントローラ
                    imgKey = "system_controller"
                Case ObjectTypeKeys.ゲートウェイ
                    imgKey = "ammy_adapter"
                Case ObjectTypeKeys.スケジュールタイマー
                    imgKey = "schedule_timer"
                Case ObjectTypeKeys.通信アダプタ
                    imgKey = "communication_adapter"
                Case ObjectTypeKeys.電源開閉器
                    ' Without power-wiring support the switch keeps an empty key and is not
                    ' placed.
                    If _root.PowerWiringSupported Then
                        imgKey = "power_switch"
                    End If
                Case ObjectTypeKeys.HRBox
                    If _root.HRBoxSupported Then
                        Select Case fse.Count
                            Case 4
                                imgKey = "hrbox_4port"
                            Case 6
                                imgKey = "hrbox_6port"
                            Case 8
                                ' An 8-port box whose item is flagged SetFlag uses the 4x2 image.
                                ' fse.Item is cast directly here, so for this count it has to be a
                                ' FixedHRBox.
                                If CType(fse.Item, FixedDataObjects.FixedHRBox).SetFlag Then
                                    imgKey = "hrbox_4x2port"
                                Else
                                    imgKey = "hrbox_8port"
                                End If
                        End Select
                    End If
            End Select
        End If

        ' Second pass on the final objType. Controllers switch to the control-wiring input mode
        ' and the Controllers layer, and piping fittings switch to free refrigerant piping. The
        ' power switch switches to power wiring only when supported, and HR boxes to free
        ' refrigerant piping. Other types leave newInputMode at None.
        Select Case objType
            Case ObjectTypeKeys.インテリジェントコントローラ, ObjectTypeKeys.マルチコントローラ, ObjectTypeKeys.システムコントローラ, ObjectTypeKeys.スケジュールタイマー, ObjectTypeKeys.ゲートウェイ, ObjectTypeKeys.通信アダプタ, ObjectTypeKeys.ONOFF集中コントローラ
                newInputMode = InputModeTypes.操作配線
                layerKey = ReservedLayerKeys.Controllers
            Case ObjectTypeKeys.トリプル, ObjectTypeKeys.ヘッダー, ObjectTypeKeys.電磁弁, ObjectTypeKeys.集合電磁弁, ObjectTypeKeys.ボールバルブ, ObjectTypeKeys.ガス管弁キット, ObjectTypeKeys.電動弁, ObjectTypeKeys.レデューサー, ObjectTypeKeys.安全しゃ断弁キット
                newInputMode = InputModeTypes.冷媒配管_フリー
            Case ObjectTypeKeys.電源開閉器
                If _root.PowerWiringSupported Then
                    newInputMode = InputModeTypes.電源配線
                    layerKey = ReservedLayerKeys.PowerSupplyWiring
                End If
            Case ObjectTypeKeys.HRBox
                If _root.HRBoxSupported Then
                    newInputMode = InputModeTypes.冷媒配管_フリー
                End If
        End Select
        ' The mode is assigned through the InputMode property only when one was chosen and it
        ' differs from the current _inputMode; None never changes the current mode.
        If newInputMode <> InputModeTypes.None And newInputMode <> _inputMode Then
            InputMode = newInputMode
        End If

        If imgKey.Length > 0 Then
            ' Fixed outdoor and indoor units are built by SetStencilActionMode, which sets its own
            ' continue, move and offset values. isPasteContinue, isMove and the offsets computed
            ' above are not passed to it.
            If isFixedObject Then
                SetStencilActionMode(New PpgGlobalModule.ShapeTagItem(objType, baseObject), _sdoActivePage, False, False)
            Else
                ' Non-fixed images must be registered with the image manager. An unknown key is
                ' shown in a warning and the method returns before anything is pasted, although
                ' the input mode may already have changed above.
                If Not _root.ImageManager.Contains(imgKey) Then
                    MessageBox.Show(imgKey & vbNewLine & "not registerd", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

                Dim multiSetPaste As Boolean = False
                Dim imgPath = _root.ImageManager.GetImage(imgKey)

                If objType = ObjectTypeKeys.室外機 AndAlso TypeOf baseObject Is FixedDataObjects.FixedOutdoorUnit Then
                    Dim fe As FixedDataObjects.FixedOutdoorUnit = CType(baseObject, FixedDataObjects.FixedOutdoorUnit)
                    ' A set of outdoor units is laid out as a grid of separate shapes, each tagged
                    ' with its own unit and with the parent as SubItem. Shapes step 200 to the
                    ' right, and after the TopRowUnitCount-th unit the next row starts at x 0, 200
                    ' lower. With TopRowUnitCount 2 and three units the pins are (0,0), (200,0)
                    ' and (0,-200); a TopRowUnitCount of 0 keeps every unit on one row.
                    If fe.Division.SetFlg Then
                        Dim x As Double = 0.0
                        Dim y As Double = 0.0
                        For cc As Integer = 1 To fe.SetOutdoorUnits.Count
                            Dim sob As FixedDataObjects.FixedOutdoorUnit = CType(fe.SetOutdoorUnits.Item(cc), FixedDataObjects.FixedOutdoorUnit)
                            groupShape = SpgAddSdoImageShape(allPasteShapes, New SdoPoint(x, y), sob.ImageKey, objType, layerKey)
                            Dim tagObj As New ShapeTagItem(objType, sob)
                            tagObj.SubItem = baseObject
                            groupShape.Tag = tagObj


                            If fe.TopRowUnitCount > 0 AndAlso cc = fe.TopRowUnitCount Then
                                x = 0.0
                                y -= 200.0
                            Else
                                x += 200.0
                            End If
                        Next
                        multiSetPaste = True
                        isPasteContinue = False
                        isMove = False
                    End If
                End If

                ' Single-shape path: one image at the origin, tagged with baseObject and with the
                ' image key recorded on the tag.
                If Not multiSetPaste Then
                    groupShape = SpgAddSdoImageShape(allPasteShapes, New SdoPoint(0.0, 0.0), imgKey, objType, layerKey)
                    Dim tagObj As New ShapeTagItem(objType, baseObject)
                    tagObj.ImageKey = imgKey
                    groupShape.Tag = tagObj

                    ' An indoor unit whose division has TwinOutdoorUnit gets its connection points
                    ' replaced by exactly two, to the left and right of the pin. The distance is
                    ' 300 in plan view and 10 otherwise, so a pin at (0,0) in plan view gives
                    ' connect points at (-300,0) and (300,0).
                    If objType = ObjectTypeKeys.室内機 Then
                        Dim idiv As FixedDataObjects.FixedIndoorUnitDivision = Nothing
                        If TypeOf baseObject Is FixedDataObjects.FixedIndoorUnit Then
                            idiv = CType(baseObject, FixedDataObjects.FixedIndoorUnit).Division
                        ElseIf TypeOf baseObject Is FixedDataObjects.FixedIndoorUnitDivision Then
                            idiv = CType(baseObject, FixedDataObjects.FixedIndoorUnitDivision)
                        End If

                        If idiv IsNot Nothing AndAlso idiv.TwinOutdoorUnit Then
                            ' 移動で追加
                            Dim length As Double = 10.0
                            If _activeSystem.DrawingMode = DocumentObjects.DrawingModeKeys.平面図 Then
                                length = 300.0
                            End If
                            groupShape.FunctionPoints.Clear()
                            groupShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, groupShape.Pin.X - length, groupShape.Pin.Y)
                            groupShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, groupShape.Pin.X + length, groupShape.Pin.Y)
                        End If
                    End If
                End If
            End If

            If allPasteShapes.Count > 0 Then
                ' Copies the shapes into a collection bound to the active page and activates the
                ' chosen layer. It then starts the paste with the first shape's pin as the
                ' reference point and the continue, move and offset values decided above.
                Dim actShapes As New SdoShapeCollection(_sdoActivePage)
                For Each item As SdoShape In allPasteShapes
                    actShapes.Add(item)
                Next
                _sdoActivePage.ActiveLayerKey = CInt(layerKey)
                _sdoActivePage.SetPasteAction(actShapes, allPasteShapes(0).Pin, isPasteContinue, isMove, offsetX, offsetY)
            End If
        Else
            ' 複数選択貼付の時
            If allPasteShapes.Count > 0 Then
                ' Reached when no image key was set. Only the riser symbols fill allPasteShapes,
                ' and groupShape is their group, whose pin becomes the reference point. This
                ' method's name is passed to SetPasteAction as an extra string argument.
                Dim actShapes As New SdoShapeCollection(_sdoActivePage)
                For Each item As SdoShape In allPasteShapes
                    actShapes.Add(item)
                Next
                _sdoActivePage.ActiveLayerKey = CInt(layerKey)
                _sdoActivePage.SetPasteAction(actShapes, groupShape.Pin, isPasteContinue, isMove, offsetX, offsetY, "StartUserShapeMode")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds unit shapes for a fixed outdoor or indoor unit through the document's
    ''' ScreenUnitShapeManager and starts pasting them on activePage; items that are stencil shapes
    ''' are left alone. Outdoor types are tried first, and enableStencil then keeps the indoor
    ''' branch from running for the same item.
    ''' </summary>
    Public Sub SetStencilActionMode(ByVal tagObj As ShapeTagItem, ByVal activePage As SdoPage, ByVal isActionModeContinue As Boolean, ByVal isSystemImport As Boolean)
        Dim enableStencil As Boolean = False
        If Not (TypeOf tagObj.Item Is StencilShape) Then
            Dim doc As Document = _root.ActiveDocument
            Dim sys = _activeSystem

            Dim tagObjList As New List(Of ShapeTagItem)()

            Dim outdoorUnit As FixedDataObjects.FixedOutdoorUnit = Nothing
            Dim outdoorUnitDivision As FixedDataObjects.FixedOutdoorUnitDivision = Nothing

            ' TryCast yields Nothing for other types, so at most one of the two outdoor variables
            ' is set; the division cast is only tried when the item is not a unit.
            outdoorUnit = TryCast(tagObj.Item, FixedDataObjects.FixedOutdoorUnit)
            If outdoorUnit Is Nothing Then
                outdoorUnitDivision = TryCast(tagObj.Item, FixedDataObjects.FixedOutdoorUnitDivision)
            End If

            If outdoorUnit IsNot Nothing OrElse outdoorUnitDivision IsNot Nothing Then
                Dim imageKeyList As New List(Of String)
                Dim pinList As New List(Of SdoPoint)
                Dim imageKey As String
                Dim imageType As String
                Dim pinCount As Integer
                Dim firstSdo As SdoPage
                If outdoorUnit IsNot Nothing Then
                    ' A unit that is a set of two or more outdoor units is split into one tag per
                    ' member. Each tag gets the set unit as SubItem, its own CAD image and a pin
                    ' at the origin. SetOutdoorUnits is indexed from 1, hence cc + 1.
                    If 2 <= outdoorUnit.SetOutdoorUnits.Count Then
                        For cc As Integer = 0 To outdoorUnit.SetOutdoorUnits.Count - 1
                            Dim setUnit As FixedDataObjects.FixedOutdoorUnit = CType(outdoorUnit.SetOutdoorUnits(cc + 1), FixedDataObjects.FixedOutdoorUnit)
                            Dim tagObjItem = New ShapeTagItem(ObjectTypeKeys.室外機, setUnit)
                            tagObjItem.SubItem = outdoorUnit
                            tagObjList.Add(tagObjItem)
                            imageKeyList.Add(setUnit.CadImageName)
                            pinList.Add(New SdoPoint(0, 0))
                        Next
                    Else
                        tagObjList.Add(tagObj)
                        imageKeyList.Add(outdoorUnit.CadImageName)
                        pinList.Add(New SdoPoint(0, 0))
                    End If
                Else
                    tagObjList.Add(tagObj)
                    imageKeyList.Add(outdoorUnitDivision.CadImageName)
                    pinList.Add(New SdoPoint(0, 0))
                End If

                ' Both the image key and the image type given to the manager are taken from the
                ' text of the page's layer 10. pinCount is 1 whenever a pin was collected, which
                ' every branch above does.
                imageKey = activePage.Layers(10).Text
                imageType = activePage.Layers(10).Text
                pinCount = If(pinList.Count <> 0, 1, 0)
                firstSdo = doc.ScreenUnitShapeManager.CreateUnitShapePageForFloorDrawingScreen(imageKeyList, imageKey, imageType, pinCount, pinList.ToArray(), ScreenUnitShapeManager.RectSides.CenterMiddle, tagObjList)

                ' Outdoor units paste once and stay in place: continue and move are both False,
                ' the reference point is the centre of the bounding rectangle of all created
                ' shapes, and the page's continue flag is cleared. If the manager returns Nothing
                ' no paste starts, but enableStencil is still set, so the indoor branch is
                ' skipped.
                If firstSdo IsNot Nothing Then
                    activePage.SetPasteAction(firstSdo.Shapes, firstSdo.Shapes.GetAllRangeRect.Center, False, False, tagObj)
                    activePage.IsActionModeContinue = False
                End If

                enableStencil = True
            End If

            If Not enableStencil Then
                Dim tagIndoorUnit As DocumentObjects.IndoorUnit = Nothing
                Dim tagFixedIndoorUnit As FixedDataObjects.FixedIndoorUnit = Nothing
                Dim tagFixedDivision As FixedDataObjects.FixedIndoorUnitDivision = Nothing

                ' A document IndoorUnit is resolved to its Master. Otherwise the item may itself
                ' be a FixedIndoorUnit, and only when no fixed unit results is it tried as a
                ' division.
                tagIndoorUnit = TryCast(tagObj.Item, DocumentObjects.IndoorUnit)
                tagFixedIndoorUnit = If(tagIndoorUnit Is Nothing, TryCast(tagObj.Item, FixedDataObjects.FixedIndoorUnit), tagIndoorUnit.Master)
                If tagFixedIndoorUnit Is Nothing Then
                    tagFixedDivision = TryCast(tagObj.Item, FixedDataObjects.FixedIndoorUnitDivision)
                End If

                If tagFixedIndoorUnit IsNot Nothing OrElse tagFixedDivision IsNot Nothing Then
                    Dim imageKey As String = activePage.Layers(10).Text
                    Dim imageType As String = activePage.Layers(10).Text

                    Dim pin As SdoPoint = New SdoPoint(0, 0)
                    Dim cadImageName As String = ""

                    If tagFixedIndoorUnit IsNot Nothing Then
                        cadImageName = tagFixedIndoorUnit.CadImageName
                    ElseIf tagFixedDivision IsNot Nothing Then
                        cadImageName = tagFixedDivision.CadImageName
                    End If

                    ' Unlike outdoor units, indoor units paste repeatedly and may be moved, with
                    ' an offset of 5000 between copies, and the page's continue flag is set to
                    ' match.
                    Dim firstSdo As SdoPage = doc.ScreenUnitShapeManager.CreateUnitShapePageForFloorDrawingScreen(cadImageName, imageKey, imageType, 1, pin, ScreenUnitShapeManager.RectSides.CenterMiddle, tagObj)
                    If firstSdo IsNot Nothing Then
                        activePage.SetPasteAction(firstSdo.Shapes, firstSdo.Shapes.GetAllRangeRect.Center, True, True, 5000, 5000, tagObj)
                        activePage.IsActionModeContinue = True
                    End If

                    enableStencil = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports whether pt coincides with a connection point among the shapes. A line segment counts
    ''' when its TopMost shape's pin equals pt, and a polyline counts when any of its ConnectPoint
    ''' function points equals pt. Groups and other shape types are skipped, and an empty collection
    ''' gives False.
    ''' </summary>
    Private Function UnitFunctionPointOnSdoPlyline(ByVal shapes As SdoShapeCollection, ByVal pt As SdoPoint) As Boolean
        Dim ret As Boolean = False
        For Each sdoc As SdoShape In shapes
            Select Case sdoc.ShapeType
                Case SdoShapeTypes.グループ
                Case SdoShapeTypes.線分
                    Dim chs As SdoShape = sdoc.TopMost
                    If chs IsNot Nothing Then
                        If pt.Identical(chs.Pin) Then
                            ret = True
                            Exit For
                        End If
                    End If
                Case SdoShapeTypes.ポリライン
                    For Each rpt As SdoFunctionPoint In sdoc.FunctionPoints
                        If rpt.Type = SdoFunctionPointTypes.ConnectPoint Then
                            If rpt.Type = SdoFunctionPointTypes.ConnectPoint Then
                                If pt.Identical(rpt.Location) Then
                                    ret = True
                                    ' Exit For here leaves only the function-point loop. The outer
                                    ' loop keeps scanning, but ret stays True, so the result is
                                    ' the same.
                                    Exit For
                                End If
                            End If
                        End If
                    Next
            End Select
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Returns the index of the vertex equal to p, or the index of the start of the segment
    ''' containing p, or -1. pointOnVertex is only ever set to True, so callers rely on it starting
    ''' False, the optional default. The last vertex is read before the loop, so the polyline needs
    ''' at least one vertex.
    ''' </summary>
    Protected Overrides Function PointOnSdoPolyline(ByRef p As SdoPoint, ByRef polyline As SdoShape, Optional ByRef pointOnVertex As Boolean = False) As Integer
        Dim i As Integer
        Dim j As Integer = -1

        If p.Identical(polyline.Vertexes.Item(polyline.Vertexes.Count - 1)) = True Then
            pointOnVertex = True
            Return polyline.Vertexes.Count - 1
        End If

        ' For each index, the vertex test runs before the segment test. With vertices (0,0),
        ' (10,0), (10,10): p (0,0) returns 0 as a vertex, p (5,0) lies on segment 0 and returns 0
        ' with pointOnVertex untouched, and p (10,10) was already returned as 2 above. The check i
        ' > Count - 2 stops at the last vertex, which has no following segment.
        For i = 0 To polyline.Vertexes.Count - 1
            If p.Identical(polyline.Vertexes.Item(i)) = True Then
                pointOnVertex = True
                j = i
                Exit For
            End If

            If i > polyline.Vertexes.Count - 2 Then Exit For

            If SdoTools.PointOnLine(p, polyline.Vertexes.Item(i), polyline.Vertexes.Item(i + 1)) = True Then
                j = i
                Exit For
            End If
        Next i

        Return j
    End Function

#End Region

#Region " タグ処理 "

#End Region

End Class

' Part of the TubingSystem class that handles equipment grouping, floor-plan shape rebuilding, an
' added-oil figure and the system's main tubes. Group keys are read across the units, tubes,
' branches, valves, risers, up/downs and comments, both to hand out the next free key and to
' gather every object sharing a key, optionally on one floor. ConnectEquipmentsToFloors, in 平面図
' mode, wipes the reserved layers of each floor page, recreates each object's shape from the shape
' it still references, then refreshes connections and information layers. GetAddOilQuty_MS3 relies
' on InMainTube and on ConvertVirtualTube, which merges tubes joined through risers and up/downs
' into one length. MainTube, MainTubes and MainTubesClear share the _mainTube field and the
' _mainTubes list.
Option Explicit On
Option Strict Off

Imports C1.Win.C1Command
Imports C1.Win.TreeView
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Belnedex.CadDrawing.O19_12
Imports Belnedex.DrawingObjects
Imports Belnedex.Utilities.EnumTypeUtil

Namespace DocumentObjects
    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

        ''' <summary>
        ''' Returns one more than the largest GenerateGroupKey found, scanning the same collections
        ''' GetObjectsWidthSameGroupKey filters. The running maximum starts at 0, so negative keys
        ''' never win, and an empty system or one whose keys are all 0 or less yields 1. Example:
        ''' outdoor units with keys 2 and 3 and a tube with key 5 give 6.
        ''' </summary>
        Public Function GetFreeGenerateGroupKey() As Integer
            ''' <summary>
            ''' チューブシステム内の機器で未使用のGenerateGroupKeyを取得するため
            ''' 機器のGenerageGroupkeyの最大数を調べる
            ''' </summary>
            ''' <returns>未使用のgenerategroupkey</returns>
            Dim ret As Integer

            ret = 0

            For Each OU As OutdoorUnit In Me.OutdoorUnits
                If OU.GenerateGroupKey > ret Then
                    ret = OU.GenerateGroupKey
                End If
            Next

            For Each IU As IndoorUnit In Me.IndoorUnits
                If IU.GenerateGroupKey > ret Then
                    ret = IU.GenerateGroupKey
                End If
            Next

            For Each ITube As Tube In Me.Tubes
                If ITube.GenerateGroupKey > ret Then
                    ret = ITube.GenerateGroupKey
                End If
            Next

            For Each IBranch As Branch In Me.Branches
                If IBranch.GenerateGroupKey > ret Then
                    ret = IBranch.GenerateGroupKey
                End If
            Next

            For Each SV As SolenoidValve In Me.SolenoidValves
                If SV.GenerateGroupKey > ret Then
                    ret = SV.GenerateGroupKey
                End If
            Next

            ' Kits are only scanned in 国内 mode; in other modes their keys cannot raise the result.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                For Each SO As SafetyShutoffValveKit In Me.SafetyShutoffValveKits
                    If SO.GenerateGroupKey > ret Then
                        ret = SO.GenerateGroupKey
                    End If
                Next
            End If

            For Each Ri As Riser In Me.Risers
                If Ri.GenerateGroupKey > ret Then
                    ret = Ri.GenerateGroupKey
                End If
            Next

            For Each Ud As UpDown In Me.UpDowns
                If Ud.GenerateGroupKey > ret Then
                    ret = Ud.GenerateGroupKey
                End If
            Next


            '注釈
            For Each CM As Comment In Comments
                If CM.GenerateGroupKey > ret Then
                    ret = CM.GenerateGroupKey
                End If
            Next

            ' Adding 1 keeps the result above every key seen, so it matches no key already used in
            ' the scanned collections.
            Return ret + 1

        End Function
        ''' <summary>
        ''' Collects every object whose GenerateGroupKey equals groupKey, in collection order:
        ''' outdoor units first, then indoor units, tubes, branches, solenoid valves, kits (国内 mode
        ''' only), risers, up/downs and comments. A negative floorKey, such as the default -1,
        ''' matches all floors; any other value keeps only objects whose Floor.Key equals it. A new
        ''' list is built on each call and is empty when nothing matches.
        ''' </summary>
        Public Function GetObjectsWidthSameGroupKey(ByVal groupKey As Integer, Optional ByVal floorKey As Integer = -1) As List(Of Object)
            Dim ret As New List(Of Object)

            For Each OU As OutdoorUnit In Me.OutdoorUnits
                ' OrElse short-circuits, so with floorKey below 0 the object's Floor is never
                ' read; with a floor filter every scanned object must have a Floor.
                If (floorKey < 0 OrElse OU.Floor.Key = floorKey) AndAlso OU.GenerateGroupKey = groupKey Then
                    ret.Add(OU)
                End If
            Next

            For Each IU As IndoorUnit In Me.IndoorUnits
                If (floorKey < 0 OrElse IU.Floor.Key = floorKey) AndAlso IU.GenerateGroupKey = groupKey Then
                    ret.Add(IU)
                End If
            Next

            For Each ITube As Tube In Me.Tubes
                If (floorKey < 0 OrElse ITube.Floor.Key = floorKey) AndAlso ITube.GenerateGroupKey = groupKey Then
                    ret.Add(ITube)
                End If
            Next

            For Each IBranch As Branch In Me.Branches
                If (floorKey < 0 OrElse IBranch.Floor.Key = floorKey) AndAlso IBranch.GenerateGroupKey = groupKey Then
                    ret.Add(IBranch)
                End If
            Next

            For Each SV As SolenoidValve In Me.SolenoidValves
                If (floorKey < 0 OrElse SV.Floor.Key = floorKey) AndAlso SV.GenerateGroupKey = groupKey Then
                    ret.Add(SV)
                End If
            Next

            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                For Each SO As SafetyShutoffValveKit In Me.SafetyShutoffValveKits
                    If (floorKey < 0 OrElse SO.Floor.Key = floorKey) AndAlso SO.GenerateGroupKey = groupKey Then
                        ret.Add(SO)
                    End If
                Next
            End If

            For Each Ri As Riser In Me.Risers
                If (floorKey < 0 OrElse Ri.Floor.Key = floorKey) AndAlso Ri.GenerateGroupKey = groupKey Then
                    ret.Add(Ri)
                End If
            Next

            For Each Ud As UpDown In Me.UpDowns
                If (floorKey < 0 OrElse Ud.Floor.Key = floorKey) AndAlso Ud.GenerateGroupKey = groupKey Then
                    ret.Add(Ud)
                End If
            Next
            For Each CM As Comment In Comments
                If (floorKey < 0 OrElse CM.Floor.Key = floorKey) AndAlso CM.GenerateGroupKey = groupKey Then
                    ret.Add(CM)
                End If
            Next
            Return ret

        End Function

        ''' <summary>
        ''' Rebuilds the drawing shapes of every floor page, and does nothing outside 平面図 mode. For
        ''' each floor it wipes the reserved layers, restores or creates the print range, then gives
        ''' each object on that floor a new shape built from its previous one. The refresh calls run
        ''' only after all floors are done, so they see the new shapes.
        ''' </summary>
        Public Sub ConnectEquipmentsToFloors()
            If Me.DrawingMode = DrawingModeKeys.平面図 Then
                For Each newTubeFlr As Floor In Me.FloorList.Values
                    ' The list is rebuilt for each floor; these are the layers whose shapes are
                    ' wiped and then recreated below.
                    Dim layerKeys As New List(Of ReservedLayerKeys)

                    layerKeys.Add(ReservedLayerKeys.Unit)
                    layerKeys.Add(ReservedLayerKeys.Branch)
                    layerKeys.Add(ReservedLayerKeys.RefrigerantTubing)
                    layerKeys.Add(ReservedLayerKeys.ControlWiring)
                    layerKeys.Add(ReservedLayerKeys.PowerSupplyWiring)
                    layerKeys.Add(ReservedLayerKeys.Controllers)
                    layerKeys.Add(ReservedLayerKeys.Accessories)
                    layerKeys.Add(ReservedLayerKeys.PrintRange)
                    layerKeys.Add(ReservedLayerKeys.UnitComment)
                    layerKeys.Add(ReservedLayerKeys.TubingSize)
                    layerKeys.Add(ReservedLayerKeys.TubingLength)
                    layerKeys.Add(ReservedLayerKeys.BranchInfomation)
                    ' Objects keep their references to the removed shapes, and the loops below
                    ' read pin, layer, image and text from those old shapes to build the
                    ' replacements.
                    _root.MainWindow.SdoWrapper.RemoveShapesByLayerKeys(newTubeFlr.Page, layerKeys)
                    newTubeFlr.Page.UndoBuffers.Clear()

                    ' An existing print range keeps its rectangle: a new rectangle is drawn on the
                    ' same corners, imports the old shape and is tagged back to the print range.
                    If newTubeFlr.PrintRange IsNot Nothing Then
                        '印刷範囲破棄-->再作成
                        newTubeFlr.PrintRange.Floor = newTubeFlr
                        Dim oShape As SdoShape = newTubeFlr.PrintRange.Shape

                        newTubeFlr.PrintRange.Shape = newTubeFlr.Page.Shapes.AddRectangle(oShape.RectRegion.ToPoint1, oShape.RectRegion.ToPoint2, ReservedLayerKeys.PrintRange)
                        newTubeFlr.PrintRange.Shape.Import(oShape)
                        newTubeFlr.PrintRange.Shape.Tag = newTubeFlr.PrintRange
                        newTubeFlr.PrintRange.Shape.Refresh()
                    Else

                        ' Without a print range, a new one is created and sized to the page's
                        ' frame.
                        Dim prtRng As New PrintRange(newTubeFlr)

                        newTubeFlr.PrintRange = prtRng

                        Dim rect As SdoRectRegion = Nothing
                        Dim targetShape As SdoShape = Nothing
                        ' Page order decides: the first shape on the Ruled_line layer (taken
                        ' through its TopMost) or on the FrameDimension layer ends the search; if
                        ' neither exists, the drawable paper region is used.
                        For Each tmpShape As SdoShape In newTubeFlr.Page.Shapes
                            If tmpShape.LayerKey = ReservedLayerKeys.Ruled_line Then
                                targetShape = tmpShape.TopMost
                                Exit For
                            ElseIf tmpShape.LayerKey = ReservedLayerKeys.FrameDimension Then
                                targetShape = tmpShape
                                Exit For
                            End If
                        Next

                        If targetShape Is Nothing Then
                            rect = newTubeFlr.Page.GetDrawPaperRectRegion
                        Else
                            rect = targetShape.RectRegion
                        End If
                        '印刷範囲
                        Dim p1 As New SdoPoint(rect.X1, rect.Y2)
                        Dim p2 As New SdoPoint(rect.X2, rect.Y1)
                        Dim prtArea As SdoRectangleShape

                        prtArea = newTubeFlr.Page.Shapes.AddRectangle(p1, p2, ReservedLayerKeys.PrintRange)
                        Dim newsh As SdoRectangleShape = prtArea
                        newsh.LineStyle = System.Drawing.Drawing2D.DashStyle.Dot
                        newsh.LineColor = System.Drawing.Color.DodgerBlue
                        ' Print widths are cleared before LineWidth 150 is set, and the shape is
                        ' tagged with the print range so each points at the other.
                        newsh.LinePrintWidth.Items.Clear()
                        newsh.LineWidth = 150
                        prtRng.Shape = prtArea
                        prtArea.Tag = prtRng
                        prtArea.Refresh()

                    End If


                    ' Units get an image reloaded from the master's CadImageName on the old
                    ' shape's layer, placed at the old pin; Tag ties the new shape back to the
                    ' unit.
                    For Each ou As OutdoorUnit In Me.OutdoorUnits
                        ' Objects are matched by Floor.Key and then given this Floor instance, so
                        ' an object holding another Floor object with the same key ends up sharing
                        ' this one.
                        If ou.Floor.Key = newTubeFlr.Key Then
                            ou.Floor = newTubeFlr
                            Dim oldShape As SdoShape = ou.Shape
                            ou.Shape = newTubeFlr.Page.Shapes.AddImage(oldShape.Pin, ou.GetImageFromDxfFile(ou.Master.CadImageName, oldShape.Layer), ReservedLayerKeys.Unit)
                            ou.Shape.Import(oldShape)
                            ou.Shape.Tag = ou
                            ou.Shape.Refresh()
                        End If
                    Next
                    For Each iu As IndoorUnit In Me.IndoorUnits
                        If iu.Floor.Key = newTubeFlr.Key Then
                            iu.Floor = newTubeFlr
                            Dim oldShape As SdoShape = iu.Shape

                            iu.Shape = newTubeFlr.Page.Shapes.AddImage(oldShape.Pin, iu.GetImageFromDxfFile(iu.Master.CadImageName, oldShape.Layer), ReservedLayerKeys.Unit)
                            iu.Shape.Import(oldShape)
                            iu.Shape.Tag = iu
                            iu.Shape.Refresh()
                        End If
                    Next

                    '配管(取り付けはチューブ-->フロア)
                    For Each tb As Tube In Me.Tubes
                        If tb.Floor.Key = newTubeFlr.Key Then
                            '　配管シェイプの作成
                            tb.Floor = newTubeFlr
                            Dim tbShape As SdoShape = tb.Shape
                            ' The polyline is created empty on the old layer key, imports the old
                            ' shape, and is then initialised with 冷媒配管_フリー and 0.
                            tb.Shape = newTubeFlr.Page.Shapes.AddPolyline(tbShape.LayerKey)
                            tb.Shape.Import(tbShape)
                            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(tb.Shape, PpgGlobalModule.InputModeTypes.冷媒配管_フリー, 0)
                            tb.Shape.Refresh()
                        End If
                    Next

                    ' Solenoid valves are rebuilt twice per floor; the shape made here is only the
                    ' source for the later solenoid loop.
                    For Each SV As SolenoidValve In Me.SolenoidValves
                        If SV.Floor.Key = newTubeFlr.Key Then
                            SV.Floor = newTubeFlr
                            Dim solShape As SdoShape = SV.Shape
                            SV.Shape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(newTubeFlr.Page.Shapes, solShape.Pin, "solenoid_valve", ObjectTypeKeys.電磁弁, ReservedLayerKeys.Accessories)
                            SV.Shape.Import(solShape)
                            SV.Shape.Refresh()
                        End If
                    Next

                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        For Each pb As SafetyShutoffValveKit In Me.SafetyShutoffValveKits
                            If pb.Floor.Key = newTubeFlr.Key Then

                                pb.Floor = newTubeFlr
                                Dim pbShape As SdoShape = pb.Shape

                                pb.Shape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(newTubeFlr.Page.Shapes, pbShape.Pin, "safety_shutoff_valve_kit", ObjectTypeKeys.安全しゃ断弁キット, PpgGlobalModule.ReservedLayerKeys.Accessories)
                                pb.Shape.Import(pbShape)
                                pb.Shape.Refresh()
                            End If

                        Next
                    End If

                    For Each ri As Riser In Me.Risers
                        If ri.Floor.Key = newTubeFlr.Key Then
                            ri.Floor = newTubeFlr
                            Dim oldShape As SdoShape = ri.Shape
                            ' Risers get a new symbol at the old pin from the drawing wrapper;
                            ' nothing is imported from the old shape.
                            ri.Shape = CType(_ownerCollection.Root.MainWindow.SdoWrapper, PPGDSSdoWrapper_Drawing).CreateSimbolShapes(newTubeFlr.Page, ObjectTypeKeys.ライザー, oldShape.Pin, 0, ReservedLayerKeys.Accessories)

                            ri.Shape.Tag = ri
                            ri.Shape.Refresh()

                        End If
                    Next

                    For Each ud As UpDown In Me.UpDowns
                        If ud.Floor.Key = newTubeFlr.Key Then
                            ud.Floor = newTubeFlr
                            Dim oldShape As SdoShape = ud.Shape
                            ' The variant argument is 0 for 立上り and 1 for any other UpDownType.
                            ud.Shape = CType(_ownerCollection.Root.MainWindow.SdoWrapper, PPGDSSdoWrapper_Drawing).CreateSimbolShapes(newTubeFlr.Page, ObjectTypeKeys.立上り立下がり, oldShape.Pin, If(ud.UpDownType = PpgGlobalModule.UpDownTypeKeys.立上り, 0, 1), ReservedLayerKeys.Accessories)
                            ud.Shape.Tag = ud
                            ud.Shape.Refresh()
                        End If
                    Next

                    For Each cmt As Comment In Me.Comments
                        ' Comments with status TS_Name are skipped and keep their shape and Floor;
                        ' the others get a new text shape with the old text, pin and layer key.
                        If cmt.Status <> CommentStatusKeys.TS_Name AndAlso cmt.Floor.Key = newTubeFlr.Key Then

                            cmt.Floor = newTubeFlr

                            Dim oldTextShape As SdoTextShape = cmt.Shape

                            cmt.Shape = newTubeFlr.Page.Shapes.AddText(oldTextShape.Pin, oldTextShape.Text, oldTextShape.LayerKey)
                            cmt.Shape.Import(oldTextShape)

                        End If
                    Next

                    '分岐
                    For Each br As Branch In Me.Branches
                        If br.Floor.Key = newTubeFlr.Key Then
                            br.Floor = newTubeFlr
                            Dim oldShape As SdoShape = br.Shape

                            ' br.Shape in the arguments still refers to the old shape, because the
                            ' call is evaluated before the property is assigned.
                            br.Shape = newTubeFlr.Page.Shapes.AddImage(br.Shape.Pin, br.Shape.RectRegion.ToSize, br.Shape.Image, br.Shape.LayerKey)
                            br.Shape.Import(oldShape)
                            br.Shape.Tag = br
                            br.Shape.Refresh()
                        End If
                    Next

                    For Each br As TripleBranch In Me.TripleBranches
                        If br.Floor.Key = newTubeFlr.Key Then
                            br.Floor = newTubeFlr
                            Dim oldShape As SdoShape = br.Shape

                            ' DirectCast throws InvalidCastException if the old shape is not an
                            ' SdoImageShape; these parts are copied as images with the old size,
                            ' pin and layer.
                            br.Shape = newTubeFlr.Page.Shapes.AddImage(oldShape.Pin, oldShape.RectRegion.ToSize, DirectCast(oldShape, SdoImageShape).Image, oldShape.LayerKey)
                            br.Shape.Import(oldShape)
                        End If
                    Next

                    For Each rdc As Reducer In Me.Reducers
                        If rdc.Floor.Key = newTubeFlr.Key Then
                            rdc.Floor = newTubeFlr
                            Dim oldShape As SdoShape = rdc.Shape

                            rdc.Shape = newTubeFlr.Page.Shapes.AddImage(oldShape.Pin, oldShape.RectRegion.ToSize, DirectCast(oldShape, SdoImageShape).Image, oldShape.LayerKey)
                            rdc.Shape.Import(oldShape)
                        End If
                    Next

                    For Each SV As SolenoidValve In Me.SolenoidValves
                        If SV.Floor.Key = newTubeFlr.Key Then
                            SV.Floor = newTubeFlr
                            Dim oldShape As SdoShape = SV.Shape
                            SV.Shape = newTubeFlr.Page.Shapes.AddImage(oldShape.Pin, oldShape.RectRegion.ToSize, DirectCast(oldShape, SdoImageShape).Image, oldShape.LayerKey)
                            SV.Shape.Import(oldShape)
                            ' oldShape is the image the loop above made on this page; only its copy stays.
                            newTubeFlr.Page.Shapes.Remove(oldShape, False)
                        End If
                    Next


                    For Each hj As HeaderJoint In Me.HeaderJoints
                        If hj.Floor.Key = newTubeFlr.Key Then
                            hj.Floor = newTubeFlr
                            Dim oldShape As SdoShape = hj.Shape
                            hj.Shape = newTubeFlr.Page.Shapes.AddImage(oldShape.Pin, oldShape.RectRegion.ToSize, DirectCast(oldShape, SdoImageShape).Image, oldShape.LayerKey)
                            hj.Shape.Import(oldShape)
                        End If
                    Next


                    For Each csv As CompoundSolenoidValve In Me.CompoundSolenoidValves
                        If csv.Floor.Key = newTubeFlr.Key Then
                            csv.Floor = newTubeFlr
                            Dim oldShape As SdoShape = csv.Shape
                            csv.Shape = newTubeFlr.Page.Shapes.AddImage(oldShape.Pin, oldShape.RectRegion.ToSize, DirectCast(oldShape, SdoImageShape).Image, oldShape.LayerKey)
                            csv.Shape.Import(oldShape)
                        End If
                    Next

                    ' HR boxes are rebuilt only when the root reports HRBoxSupported.
                    If _root.HRBoxSupported Then
                        For Each HR As HRBox In Me.HRBoxes
                            If HR.Floor.Key = newTubeFlr.Key Then
                                HR.Floor = newTubeFlr
                                Dim oldShape As SdoShape = HR.Shape
                                HR.Shape = newTubeFlr.Page.Shapes.AddImage(oldShape.Pin, oldShape.RectRegion.ToSize, DirectCast(oldShape, SdoImageShape).Image, oldShape.LayerKey)
                                HR.Shape.Import(oldShape)
                            End If
                        Next
                    End If
                Next
                ' These run once, after every floor has been rebuilt, and work on the new shapes.
                Me.RefreshConnectedUpDown()
                Me.Risers.RefreshRiserStates()
                Me.Drawing.RefreshBranch()
                Me.Connection.RefreshConnections()
                Me.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            End If
        End Sub

        ''' <summary>
        ''' Returns the stored docking-tab control.
        ''' </summary>
        Public ReadOnly Property FloorTabControl As C1DockingTab
            Get
                Return _floorTabControl
            End Get
        End Property
        ''' <summary>
        ''' Sums 30 per unit of length for each qualifying tube whose master gas pipe size is 53.98,
        ''' and returns 0 unless the outdoor units' TotalHorsePower lies in 62 to 70 inclusive.
        ''' Horsepower and the main tube come from Me, while the scanned tubes come from TbSys. The
        ''' function name serves as the accumulator, starting at 0. Example: qualifying tubes with
        ''' virtual lengths 12 and 3 give 360 + 90 = 450.
        ''' </summary>
        Public Function GetAddOilQuty_MS3(TbSys As TubingSystem, Optional ByVal dispNumber As Integer = 1) As Double
            GetAddOilQuty_MS3 = 0
            Select Case Me.OutdoorUnits.TotalHorsePower
                Case 62 To 70
                    If Me.InMainTube Is Nothing Then
                        Return 0
                    End If
                    ' Both tests are double negatives: the whole system yields 0 when the main
                    ' tube's SizeUpIndex and ManualSizeUpIndex are both 0; if either is nonzero,
                    ' the scan goes on.
                    If Not Me.InMainTube.SizeUpIndex <> 0 AndAlso Not Me.InMainTube.ManualSizeUpIndex <> 0 Then
                        Return 0
                    End If
                    For Each ITube As Tube In TbSys.Tubes
                        Dim t As Tube = Nothing
                        ' Tubes with no in items are not counted, and the same size-up test then
                        ' skips tubes whose two indexes are both 0.
                        If ITube.InItems.Count > 0 Then
                            If Not ITube.SizeUpIndex <> 0 AndAlso Not ITube.ManualSizeUpIndex <> 0 Then
                                Continue For
                            End If
                            ' Tubes fed by a riser or up/down are skipped because
                            ' ConvertVirtualTube, started from the tube upstream, already adds
                            ' their length into that tube's total.
                            If TypeOf ITube.InItems(0) Is Riser OrElse TypeOf ITube.InItems(0) Is UpDown Then
                                Continue For
                            End If
                            t = Me.ConvertVirtualTube(ITube)

                            If t.Master IsNot Nothing Then
                                ' The comparison is exact, so any other Double, however close,
                                ' adds nothing; a merged tube without a Master is ignored.
                                If Convert.ToDouble(t.Master.GasPipeSize) = 53.98 Then
                                    GetAddOilQuty_MS3 += t.Length * 30
                                End If
                            End If
                        End If
                    Next
            End Select

        End Function

        ''' <summary>
        ''' Returns a new Tube (key -1, same owner collection) imported from tb. Its Length grows
        ''' across chains of risers and up/downs, and its OutItems end up holding only the first out
        ''' item where the chain reaches something else, or nothing where it dead-ends. Example: tb,
        ''' then a riser with GetBetweenRiserHeight 3, its connected riser, a tube of length 6 and a
        ''' branch: this adds 9 to ret.Length and leaves the branch as the only out item.
        ''' </summary>
        Public Function ConvertVirtualTube(ByVal tb As Tube) As Tube
            Dim ret As New Tube(tb.OwnerCollection, -1)
            Dim t As Tube
            ret.Import(tb, False)
            t = tb
            Do While True
                If t.OutItems.Count > 0 Then

                    Select Case GetObjectType(t.OutItems(0))

                        Case ObjectTypeKeys.ライザー
                            Dim ri As Riser = t.OutItems(0)
                            ' A riser continues the chain only through its ConnectedRiser, and
                            ' only when that riser's first out item is a tube; otherwise the walk
                            ' stops with no out items.
                            If ri.ConnectedRiser IsNot Nothing Then
                                Dim Ri1 As Riser = ri.ConnectedRiser
                                If Ri1.OutItems.Count > 0 AndAlso TypeOf Ri1.OutItems(0) Is Tube Then
                                    t = Ri1.OutItems(0)
                                    ret.Length += (ri.GetBetweenRiserHeight + t.Length)
                                Else
                                    ret.OutItems.Clear()
                                    Exit Do
                                End If
                            Else
                                ret.OutItems.Clear()
                                Exit Do
                            End If
                        Case ObjectTypeKeys.立上り立下がり
                            Dim ud As UpDown = t.OutItems(0)
                            If ud.OutItems.Count > 0 AndAlso TypeOf ud.OutItems(0) Is Tube Then
                                t = ud.OutItems(0)
                                ' The up/down height counts by absolute value, so a height of -2.5
                                ' before a tube of length 4 adds 6.5.
                                ret.Length += (Convert.ToDouble(Math.Abs(ud.UpDownHeight)) + t.Length)
                            Else
                                ret.OutItems.Clear()
                                Exit Do
                            End If
                        ' Any other first out item ends the walk and becomes ret's single out
                        ' item.
                        Case Else
                            ret.OutItems.Clear()
                            If t.OutItems.Count > 0 Then
                                ret.OutItems.Add(t.OutItems(0))
                            End If
                            Exit Do
                    End Select
                Else
                    ret.OutItems.Clear()
                    Exit Do
                End If
            Loop

            Return ret
        End Function

        ''' <summary>
        ''' Forgets both the single main tube and the list, after which MainTube returns Nothing.
        ''' </summary>
        Public Sub MainTubesClear()
            _mainTubes.Clear()
            _mainTube = Nothing
        End Sub
        ''' <summary>
        ''' With any entry in _mainTubes, the getter defers to OutMainTube; only with an empty list
        ''' does it return _mainTube directly. Setting Nothing stores Nothing and can add a Nothing
        ''' entry to the list.
        ''' </summary>
        Public Property MainTube As Tube
            Get
                MainTube = Nothing
                If _mainTubes.Count > 0 Then
                    MainTube = OutMainTube
                Else
                    MainTube = _mainTube
                End If

            End Get
            Set(value As Tube)
                _mainTube = value
                ' In 系統図 mode only the latest main tube is kept; other modes collect each
                ' distinct value.
                If Me.DrawingMode = DrawingModeKeys.系統図 Then
                    _mainTubes.Clear()
                End If
                ' Contains keeps a tube from being listed twice when it is set again.
                If Not _mainTubes.Contains(value) Then
                    _mainTubes.Add(value)
                End If

            End Set
        End Property

        ''' <summary>
        ''' Returns the live list itself, so callers that add or clear entries change what MainTube,
        ''' InMainTube and the setter see.
        ''' </summary>
        Public ReadOnly Property MainTubes As List(Of DocumentObjects.Tube)
            Get
                Return _mainTubes

            End Get
        End Property
        ''' <summary>
        ''' With exactly one entry, that entry is returned as is, even if it is Nothing. With none
        ''' or several, the first non-Nothing tube in list order that has exactly one in item, a
        ''' Branch or an OutdoorUnit, wins; if none qualifies, the result is Nothing.
        ''' </summary>
        Public ReadOnly Property InMainTube As Tube
            Get
                If Me.MainTubes.Count = 1 Then
                    Return Me.MainTubes(0)
                Else


                    Dim ret As Tube = Nothing
                    For Each ITube As Tube In Me.MainTubes
                        If ITube IsNot Nothing Then
                            If ITube.InItems.Count = 1 Then
                                If TypeOf ITube.InItems(0) Is Branch Or TypeOf ITube.InItems(0) Is OutdoorUnit Then
                                    ret = ITube
                                    Exit For
                                End If
                            End If
                        End If

                    Next
                    Return ret
                End If
            End Get
        End Property
    End Class
End Namespace

' Loads and saves one tubing system's settings, equipment and drawing objects as XML, in two
' halves that mirror each other's element names and mode conditions. LoadXml reads the drawing
' mode first, because the mode decides which helper objects and wrapper are created, whether
' floors, risers and up/downs exist, and which refresh path runs once everything is read. After
' the collections are loaded it rebuilds custom symbol shapes, refreshes connections and
' decorations in a fixed order, and gives every floor a print range. AppendXml writes the same
' values and also prunes degenerate control wires and empty comments from the live document before
' writing them.
Option Strict Off
Option Explicit On
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjects.BaseCollections
Imports Belnedex.CadDrawing.O19_12
Imports System.Drawing.Drawing2D
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Linq
Imports System.Xml
Imports Lorvolin.Utilitys
Imports Lorvolin.PpgGlobalModule
Imports Lorvolin.FixedDataObjects

Namespace DocumentObjects
    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

        ''' <summary>
        ''' Restores this system from its XML element. The order of steps matters: mode and helpers
        ''' first, then floors and page, then the collections, then shape rebuilding and refreshes,
        ''' which need every collection already loaded.
        ''' </summary>
        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)
            Dim wkElem As XmlElement = Nothing

            ' The mode is stored as an integer and cast back to DrawingModeKeys; the checks below
            ' read the _drawingMode field, so the property assignment must come first.
            DrawingMode = CType(Lorvolin.Utilitys.ConvertValue.ToInt(XmlTools.GetValue(parent, "DrawingMode")), DrawingModeKeys)
            ' Only in 平面図 mode are the connection, drawing and error-check helpers replaced by the
            ' _Drawing variants from ObjectCreator; the Connection and Drawing calls near the end
            ' of this method use whichever helpers are in place.
            If _drawingMode = DrawingModeKeys.平面図 Then
                _connection = _root.ObjectCreator.CreateTubingSystemConnection_Drawing(Me)
                _drawing = _root.ObjectCreator.CreateTubingSystemDrawing_Drawing(Me)
                _errorCheck = _root.ObjectCreator.CreateTubingSystemErrorCheck_Drawing(Me)
            End If
            ' The wrapper must match the mode before AddSdoPage is called on it further down and
            ' before CreateCustomShapes casts it.
            _root.MainWindow.SelectSdoWrapper(_drawingMode, False)

            '階層化
            If Me.DrawingMode = DrawingModeKeys.平面図 Then
                ' The floor list is rebuilt from scratch. A floor is kept only if the document
                ' still has a floor with the saved Key, so saved floors that the document no
                ' longer has are dropped without error.
                _floorList.Clear()
                wkElem = parent("Floors")
                'まず階層インスタンスの作成
                'この際に取得したFloorKeyと設計図の階層のFloorKeyが異なっていたら、設計図の階層のFloorKeyを採用する
                '↑異なるという事は階層を追加されているため
                For Each xel As Xml.XmlElement In wkElem.ChildNodes
                    Dim floorKey As Integer = Lorvolin.Utilitys.ConvertValue.ToInt(XmlTools.GetValue(xel, "Key"))
                    If _ownerCollection.Document.Floors.Contains(floorKey) Then
                        Dim newFloor As New Floor(_root, floorKey)
                        ' Page settings, layers and base-line shape keys are copied from the
                        ' document's floor, not from this XML; the XML supplies only the key and
                        ' the print range.
                        newFloor.Import(_ownerCollection.Document.Floors(floorKey))
                        newFloor.Page.PaperKey = _ownerCollection.Document.Floors(floorKey).Page.PaperKey
                        newFloor.Page.PaperOrientation = _ownerCollection.Document.Floors(floorKey).Page.PaperOrientation
                        newFloor.Page.PaperScale = _ownerCollection.Document.Floors(floorKey).Page.PaperScale
                        'レイヤーをインポート
                        CType(newFloor.Page.Layers, Belnedex.BaseCollections.CountKeyCollectionBase(Of SdoLayerCollection, SdoLayer)).Import(_ownerCollection.Document.Floors(floorKey).Page.Layers)
                        '基本線関係
                        newFloor.Page.Shapes.StartingPointShapeKeys.Import(_ownerCollection.Document.Floors(floorKey).Page.Shapes.StartingPointShapeKeys)
                        newFloor.Page.Shapes.FunctionPointShapeKeys.Import(_ownerCollection.Document.Floors(floorKey).Page.Shapes.FunctionPointShapeKeys)
                        newFloor.Page.Shapes.LineTipConnectionInfoShapeKeys.Import(_ownerCollection.Document.Floors(floorKey).Page.Shapes.LineTipConnectionInfoShapeKeys)

                        '2012/06/21 背景画像補間モード変更
                        Dim screenImageZoomQuality As New Belnedex.DrawingObjects.ImageZoomQuality
                        ' Background images use nearest-neighbour sampling with a half-pixel
                        ' offset on the way in and high-quality bicubic on the way out; each floor
                        ' gets its own ImageZoomQuality instance.
                        screenImageZoomQuality.InInterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
                        screenImageZoomQuality.InPixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.Half
                        screenImageZoomQuality.OutInterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                        screenImageZoomQuality.OutPixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.Default

                        newFloor.Page.DefaultScreenImageZoomQuality = screenImageZoomQuality

                        _floorList.Add(floorKey, newFloor)
                    End If
                Next
                ' Tab pages and background images are refreshed only after every floor exists, so
                ' the print-range pass below can already work on complete floors.
                RefreshFloorTabPages()

                '背景画像の読み込み
                Me.RefreshBackGroundImage()

                ' A second pass over the same Item elements restores print ranges. It is done
                ' apart from the first so that tab pages and backgrounds are in place first, and
                ' it touches only floors that survived the first pass.
                For Each xel As Xml.XmlElement In wkElem.ChildNodes
                    Dim floorKey As Integer = Lorvolin.Utilitys.ConvertValue.ToInt(XmlTools.GetValue(xel, "Key"))
                    If _floorList.ContainsKey(floorKey) Then
                        Dim targetFloor As Floor = _floorList(floorKey)
                        For Each childXel As Xml.XmlElement In xel.ChildNodes
                            If childXel IsNot Nothing Then
                                ' Each child element of the floor item replaces PrintRange with a
                                ' fresh one loaded from that child, so the last child element is
                                ' what remains. Floors left without one get a default rectangle
                                ' near the end of this method.
                                targetFloor.PrintRange = New PrintRange(targetFloor)
                                targetFloor.PrintRange.LoadXml(childXel)
                            End If
                        Next
                    End If
                Next


            End If

            '全般


            _elevation = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "Elevation"))
            ' Missing values go through ConvertValue; the same names are written by AppendXml with
            ' ToString.
            _measureCoefficient = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "MeasureCoefficient"))
            _temperature.LoadXml(parent)
            _waterTemp.Summer = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "WaterTemperatureSummer"))
            _waterTemp.Winter = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "WaterTemperatureWinter"))
            _antiFreezeSolution = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "AntiFreezeSolution"))
            _waterFlow = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "WaterFlow"))
            _minRoomDimensionWidth = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "MinRoomDimensionWidth"))
            _minRoomDimensionLength = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "MinRoomDimensionLength"))
            _minRoomDimensionHeight = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "MinRoomDimensionHeight"))

            ' The bottom-floor dimensions are read only in 国内 mode, matching AppendXml, which
            ' writes them only in that mode; in other modes these fields keep their current
            ' values.
            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                _minBottomFloorRoomDimensionWidth = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "MinBottomFloorRoomDimensionWidth"))
                _minBottomFloorRoomDimensionLength = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "MinBottomFloorRoomDimensionLength"))
                _minBottomFloorRoomDimensionHeight = Lorvolin.Utilitys.ConvertValue.ToDouble(XmlTools.GetValue(parent, "MinBottomFloorRoomDimensionHeight"))
            End If

            _canvasBlockCount = Lorvolin.Utilitys.ConvertValue.ToInt(XmlTools.GetValue(parent, "CanvasBlockCount"))

            _linkSystemNumber = Lorvolin.Utilitys.ConvertValue.ToInt(XmlTools.GetValue(parent, "LinkSystemNumber"))

            ' The saved key is looked up in the fixed master data. An unknown or missing key
            ' leaves _setOutdoorUnit as it was rather than clearing it; AppendXml omits the
            ' element when no unit is set.
            Dim setMasterKey As Integer = Lorvolin.Utilitys.ConvertValue.ToInt(Lorvolin.Utilitys.XmlTools.GetValue(parent, "SetOutdoorUnitMasterKey"))
            If FixedDatas.OutdoorUnits.Contains(setMasterKey) Then
                _setOutdoorUnit = FixedDatas.OutdoorUnits(setMasterKey)
            End If

            ' AppendXml always writes UseNewBranchFlag, but it is read back only in 国内 mode, which
            ' is also the only place here that sets _loadSystemFlag to True.
            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                _useNewBranchFlag = Lorvolin.Utilitys.ConvertValue.ToBool(XmlTools.GetValue(parent, "UseNewBranchFlag"))
                _loadSystemFlag = True
            End If

            '2013/03/05 新ブランチ対応
            If XmlTools.GetValue(parent, "UseBranchType").ToString <> "" Then
                _useBranchType = CType(XmlTools.GetValue(parent, "UseBranchType"), UseBranchTypes)
            End If

            If _root.PowerWiringSupported Then
                ' This must be read before the control wires load, because the dash-style check
                ' after ControlWires compares against it.
                _powerSupplyWiringTypeKey = Lorvolin.Utilitys.ConvertValue.ToInt(XmlTools.GetValue(parent, "PowerSupplyWiringTypeKey"))
            End If

            ' The page is created only after SelectSdoWrapper has run; _sdoPage is the page that
            ' the 系統図 refresh and AppendXml's pruning of wires and comments work on.
            _sdoPage = _root.MainWindow.SdoWrapper.AddSdoPage(Me, _tabPage, False, Nothing)

            '機器系
            wkElem = parent("OutdoorUnits")
            ' Each collection element is optional; when one is absent, that collection is left
            ' untouched.
            If wkElem IsNot Nothing Then
                _outdoorUnits.LoadXml(wkElem)
            End If

            wkElem = parent("IndoorUnits")
            If wkElem IsNot Nothing Then
                _indoorUnits.LoadXml(wkElem)
                ' If no indoor unit has an Order above zero, orders are numbered from position:
                ' three units loaded with Order 0 get 1, 2 and 3. If even one unit has an Order
                ' above zero, every order is kept as loaded, zeros included.
                Dim nonInputOrder As Boolean = True
                For Each unit As IndoorUnit In _indoorUnits
                    If unit.Order > 0 Then
                        nonInputOrder = False
                        Exit For
                    End If
                Next
                If nonInputOrder Then
                    For Each unit As IndoorUnit In _indoorUnits
                        unit.Order = unit.IndexOf + 1
                    Next
                End If
            End If

            wkElem = parent("IceThermalStorageUnits")
            If wkElem IsNot Nothing Then
                _iceThermalStorageUnits.LoadXml(wkElem)
            End If

            wkElem = parent("Tubes")
            If wkElem IsNot Nothing Then
                _tubes.LoadXml(wkElem)
                Dim tbIndex As Integer = 0
                ' The index advances only when nothing is removed, because RemoveAt shifts the
                ' next tube into the same slot. Example: for [A without shape, B valid], A is
                ' removed at index 0, B moves to 0 and is checked, then the index becomes 1 and
                ' the loop ends.
                While tbIndex <= _tubes.Count - 1

                    Dim tb As Tube = _tubes.ItemAt(tbIndex)

                    Dim deleteflag As Boolean = False

                    ' A tube with no shape, or with a shape that has no vertexes, cannot be drawn
                    ' and is dropped.
                    If tb.Shape Is Nothing Then
                        deleteflag = True
                    Else
                        If tb.Shape.Vertexes.Count = 0 Then
                            deleteflag = True
                        End If
                    End If

                    If deleteflag = True Then
                        _tubes.RemoveAt(tbIndex)
                    Else
                        tbIndex += 1
                    End If

                End While
            End If

            wkElem = parent("Branches")
            If wkElem IsNot Nothing Then
                _branches.LoadXml(wkElem)
            End If

            wkElem = parent("HeaderJoints")
            If wkElem IsNot Nothing Then
                _headerJoints.LoadXml(wkElem)
            End If

            '2010/08/25 家庭用追加
            wkElem = parent("SolenoidValves")
            If wkElem IsNot Nothing Then
                _solenoidValves.LoadXml(wkElem)
            End If
            wkElem = parent("CompoundSolenoidValves")
            If wkElem IsNot Nothing Then
                _compoundSolenoidValves.LoadXml(wkElem)
            End If
            ' Safety shutoff valve kits are read only in 国内 mode, mirroring AppendXml.
            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                wkElem = parent("SafetyShutoffValveKits")
                If wkElem IsNot Nothing Then
                    _safetyShutoffValveKits.LoadXml(wkElem)
                End If
            End If

            wkElem = parent("TripleBranches")
            If wkElem IsNot Nothing Then
                _tripleBranches.LoadXml(wkElem)
            End If

            wkElem = parent("Reducers")
            If wkElem IsNot Nothing Then
                _reducers.LoadXml(wkElem)
            End If

            ' HR boxes are written after ControllerAdaptors by AppendXml, but elements are looked
            ' up by name, so the element order in the file does not matter.
            If _root.HRBoxSupported Then
                wkElem = parent("HRBoxes")
                If wkElem IsNot Nothing Then
                    _hrBoxes.LoadXml(wkElem)
                End If
            End If

            '立上り立下げ系
            If Me.DrawingMode = DrawingModeKeys.平面図 Then

                ' Risers and up/downs exist only in 平面図 mode; in 系統図 mode these fields and
                ' collections keep whatever they already hold.
                _riserBaseName = XmlTools.GetValue(parent, "RiserBaseName")

                wkElem = parent("Risers")
                If wkElem IsNot Nothing Then
                    _risers.LoadXml(wkElem)
                End If

                wkElem = parent("UpDowns")
                If wkElem IsNot Nothing Then
                    _upDowns.LoadXml(wkElem)
                End If

            End If

            '制御配線系
            wkElem = parent("ControlWires")
            If wkElem IsNot Nothing Then
                _controlWires.LoadXml(wkElem)

                ' Control wires switch to a dash-dot line only when power wiring is supported, a
                ' division is set, the group is PAC_E形エスパシオ and the wiring type is 電源配線3線式. Each
                ' shape is refreshed after the change so it redraws.
                If _root.PowerWiringSupported AndAlso OutdoorUnitDivision IsNot Nothing AndAlso _
                    (OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_E形エスパシオ And _powerSupplyWiringTypeKey = PowerSupplyWiringTypeKeys.電源配線3線式) Then
                    '点線を１点鎖線表示に変更
                    For Each obj As ControlWire In _controlWires
                        If obj.Shape IsNot Nothing Then
                            CType(obj.Shape, Belnedex.DrawingObjects.SdoShape).LineStyle = Drawing2D.DashStyle.DashDot
                            CType(obj.Shape, Belnedex.DrawingObjects.SdoShape).Refresh()
                        End If
                    Next
                End If
            End If

            wkElem = parent("LinkSystems")
            If wkElem IsNot Nothing Then
                _linkSystems.LoadXml(wkElem)
            End If

            wkElem = parent("ControllerAdaptors")
            If wkElem IsNot Nothing Then
                _controllerAdaptors.LoadXml(wkElem)
            End If

            ' Power wires and switches are read only when power wiring is supported, the same
            ' condition under which AppendXml writes them.
            If _root.PowerWiringSupported Then
                wkElem = parent("PowerWires")
                If wkElem IsNot Nothing Then
                    _powerWires.LoadXml(wkElem)
                End If

                wkElem = parent("PowerSwitches")
                If wkElem IsNot Nothing Then
                    _powerSwitches.LoadXml(wkElem)
                End If
            End If

            wkElem = parent("FreeTexts")
            If wkElem IsNot Nothing Then
                _comments.LoadXml(wkElem)
            End If

            ' Riser connections are resolved here, before CreateCustomShapes rebuilds the riser
            ' shapes from their pins.
            If Me.DrawingMode = DrawingModeKeys.平面図 Then
                'Riserのリンクはこの時点でやる必要が有る。
                Me.RefreshRiserConnections()
                '立上り立下げのジェネリックリストが読み込まれていないのでまだ見た目の状態が更新されていません
                _risers.RefreshRiserStates()
            End If

            ' Up/down and riser shapes are rebuilt only after every collection has been read.
            CreateCustomShapes()

            'シェイプの追加とロード後に実行
            If Me.DrawingMode = DrawingModeKeys.系統図 Then
                _sdoPage.Shapes.RefreshAll()
            Else
                For Each fl As Floor In FloorList.Values
                    fl.Page.Shapes.RefreshAll()
                Next
            End If

            ' Branch and model-number positions are adjusted before connections are recomputed,
            ' and connections are recomputed before the information layer and wiring decorations
            ' that draw from them.
            Drawing.RefreshBranch()

            '機器型番表示位置の調整はここで行う
            Drawing.RefreshModelNumbers()

            '配管系の設定状態による見た目の状態を更新する

            'ここで一度すべてのコネクションを取る
            Connection.RefreshConnections()

            Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            Drawing.RefreshControlWiringDecoration()

            If _root.PowerWiringSupported Then
                ' Power-supply wiring connections are computed before their decoration is drawn,
                ' and only when power wiring is supported.
                Connection.RefreshPowerSupplyWiringConnection()
                Drawing.RefreshPowerSupplyWiringDecoration()
            End If

            For Each fl As Floor In _floorList.Values
                ' A floor whose XML gave no print range gets a default rectangle. Its bounds come
                ' from the first shape found on the CAD background layer (using its TopMost) or on
                ' the picture background layer, and otherwise from the page's paper rectangle.
                If fl.PrintRange Is Nothing Then
                    Dim pr As PrintRange = New PrintRange(fl)
                    fl.PrintRange = pr
                    Dim drawPaperRectRegion As SdoRectRegion = Nothing
                    Dim baseRectShape As SdoShape = Nothing
                    For Each shape As SdoShape In fl.Page.Shapes
                        If shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD Then
                            baseRectShape = shape.TopMost
                            Exit For
                        ElseIf shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundPicture Then
                            baseRectShape = shape
                            Exit For
                        End If
                    Next
                    If baseRectShape Is Nothing Then
                        drawPaperRectRegion = fl.Page.GetDrawPaperRectRegion()
                    Else
                        drawPaperRectRegion = baseRectShape.RectRegion
                    End If
                    ' p1 and p2 are opposite corners: for a region from (0,0) to (100,50), p1 is
                    ' (0,50) and p2 is (100,0).
                    Dim p1 As New SdoPoint(drawPaperRectRegion.X1, drawPaperRectRegion.Y2)
                    Dim p2 As New SdoPoint(drawPaperRectRegion.X2, drawPaperRectRegion.Y1)
                    Dim sh As SdoRectangleShape = fl.Page.Shapes.AddRectangle(p1, p2, PpgGlobalModule.ReservedLayerKeys.PrintRange)
                    sh.LineStyle = DashStyle.Dot
                    sh.LineColor = Color.DodgerBlue
                    ' Print widths are cleared so the screen line width of 150 is the only width
                    ' setting. The Tag links the shape back to its print range, and pr.Shape links
                    ' the other way.
                    sh.LinePrintWidth.Items.Clear()
                    sh.LineWidth = 150
                    pr.Shape = sh
                    sh.Tag = pr
                    sh.Refresh()
                End If

            Next
            '再表示時にシステム区画を調整
            Me.UpdateSystemBorder()

            ' The name is set last, after all pages and shapes exist.
            SystemName = _text
        End Sub

        ''' <summary>
        ''' Rebuilds every up/down and riser symbol from its saved pin. Objects whose shape did not
        ''' load are removed, and the rest have their old shape removed from the floor page and
        ''' replaced with a new symbol on the Accessories layer.
        ''' </summary>
        Private Sub CreateCustomShapes()
            'UpDown
            Dim removeUpDownList As New List(Of UpDown)
            Dim recreateUpDownList As New List(Of CreateCustomShape)
            For Each obj As UpDown In _upDowns
                If obj.Shape IsNot Nothing Then
                    obj.Floor.Page.Shapes.Remove(obj.Shape, True)
                    '復元用パラメータを保持する(pinだけ)
                    Dim customShape As New CreateCustomShape With {.pin = obj.Shape.Pin, .obj = obj}
                    recreateUpDownList.Add(customShape)
                Else
                    removeUpDownList.Add(obj)
                End If
            Next
            '削除
            For Each obj As UpDown In removeUpDownList
                _upDowns.Remove(obj)
            Next
            '上下再作成
            For Each obj As CreateCustomShape In recreateUpDownList
                Dim upDownObj As UpDown = CType(obj.obj, UpDown)
                ' The CType needs the current SdoWrapper to be a PPGDSSdoWrapper_Drawing whenever
                ' there is something to recreate; the new shape's Tag points back to its object
                ' before Refresh.
                upDownObj.Shape = CType(_root.MainWindow.SdoWrapper, PPGDSSdoWrapper_Drawing).CreateSimbolShapes(upDownObj.Floor.Page, PpgGlobalModule.ObjectTypeKeys.立上り立下がり, _
                    obj.pin, upDownObj.UpDownType, PpgGlobalModule.ReservedLayerKeys.Accessories)
                upDownObj.Shape.Tag = upDownObj
                upDownObj.Shape.Refresh()
            Next

            'Riser
            Dim removeRiserList As New List(Of Riser)
            Dim recreateRiserList As New List(Of CreateCustomShape)
            For Each obj As Riser In _risers
                If obj.Shape IsNot Nothing Then
                    obj.Floor.Page.Shapes.Remove(obj.Shape, True)
                    '復元用パラメータを保持する(pinだけ)
                    Dim customShape As New CreateCustomShape With {.pin = obj.Shape.Pin, .obj = obj}
                    recreateRiserList.Add(customShape)
                Else
                    removeRiserList.Add(obj)
                End If
            Next
            '削除
            For Each obj As Riser In removeRiserList
                _risers.Remove(obj)
            Next
            '上下再作成
            For Each paramObj As CreateCustomShape In recreateRiserList
                Dim obj As Riser = CType(paramObj.obj, Riser)
                obj.Shape = CType(_root.MainWindow.SdoWrapper, PPGDSSdoWrapper_Drawing).CreateSimbolShapes(obj.Floor.Page, PpgGlobalModule.ObjectTypeKeys.ライザー, _
                            paramObj.pin, obj.State, PpgGlobalModule.ReservedLayerKeys.Accessories)
                obj.Shape.Tag = obj
                obj.Shape.Refresh()
            Next

        End Sub

        ''' <summary>
        ''' Writes this system under the given element, using the names and mode conditions LoadXml
        ''' reads. It also changes the live document: control wires with at most one vertex and
        ''' comments without visible text are removed from their collections and from _sdoPage
        ''' before being written.
        ''' </summary>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)
            Dim wkElem As XmlElement

            ' Enums are written as integers, which LoadXml casts back.
            parent.AppendValue("DrawingMode", CInt(_drawingMode).ToString())
            parent.AppendValue("Elevation", _elevation.ToString())
            parent.AppendValue("MeasureCoefficient", _measureCoefficient.ToString())
            _temperature.AppendXml(parent)
            parent.AppendValue("WaterTemperatureSummer", _waterTemp.Summer.ToString())
            parent.AppendValue("WaterTemperatureWinter", _waterTemp.Winter.ToString())
            parent.AppendValue("AntiFreezeSolution", _antiFreezeSolution.ToString())
            parent.AppendValue("WaterFlow", _waterFlow.ToString())
            parent.AppendValue("MinRoomDimensionWidth", _minRoomDimensionWidth.ToString())
            parent.AppendValue("MinRoomDimensionLength", _minRoomDimensionLength.ToString())
            parent.AppendValue("MinRoomDimensionHeight", _minRoomDimensionHeight.ToString())

            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                parent.AppendValue("MinBottomFloorRoomDimensionWidth", _minBottomFloorRoomDimensionWidth.ToString())
                parent.AppendValue("MinBottomFloorRoomDimensionLength", _minBottomFloorRoomDimensionLength.ToString())
                parent.AppendValue("MinBottomFloorRoomDimensionHeight", _minBottomFloorRoomDimensionHeight.ToString())
            End If
            parent.AppendValue("CanvasBlockCount", _canvasBlockCount.ToString())
            ' The outdoor unit is written by master key only when one is set.
            If _setOutdoorUnit IsNot Nothing Then
                parent.AppendValue("SetOutdoorUnitMasterKey", _setOutdoorUnit.Key.ToString)
            End If
            parent.AppendValue("LinkSystemNumber", _linkSystemNumber.ToString)

            If _root.PowerWiringSupported Then
                parent.AppendValue("PowerSupplyWiringTypeKey", CInt(_powerSupplyWiringTypeKey).ToString())
            End If

            ' Both branch values are always written, even though LoadXml reads UseNewBranchFlag
            ' only in 国内 mode.
            parent.AppendValue("UseNewBranchFlag", _useNewBranchFlag.ToString())
            parent.AppendValue("UseBranchType", CInt(_useBranchType).ToString())

            wkElem = parent.AppendElement("OutdoorUnits")
            _outdoorUnits.AppendXml(wkElem)

            wkElem = parent.AppendElement("IndoorUnits")
            _indoorUnits.AppendXml(wkElem)

            wkElem = parent.AppendElement("IceThermalStorageUnits")
            _iceThermalStorageUnits.AppendXml(wkElem)


            wkElem = parent.AppendElement("Tubes")
            _tubes.AppendXml(wkElem)

            wkElem = parent.AppendElement("Branches")
            _branches.AppendXml(wkElem)

            wkElem = parent.AppendElement("HeaderJoints")
            _headerJoints.AppendXml(wkElem)

            '2010/08/25 家庭用追加
            wkElem = parent.AppendElement("SolenoidValves")
            _solenoidValves.AppendXml(wkElem)
            wkElem = parent.AppendElement("CompoundSolenoidValves")
            _compoundSolenoidValves.AppendXml(wkElem)
            If _root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                wkElem = parent.AppendElement("SafetyShutoffValveKits")
                _safetyShutoffValveKits.AppendXml(wkElem)
            End If

            wkElem = parent.AppendElement("TripleBranches")
            _tripleBranches.AppendXml(wkElem)

            wkElem = parent.AppendElement("Reducers")
            _reducers.AppendXml(wkElem)

            ' Risers and up/downs are written only in 平面図 mode, which is the only mode in which
            ' LoadXml reads them.
            If Me.DrawingMode = DrawingModeKeys.平面図 Then
                parent.AppendValue("RiserBaseName", _riserBaseName)

                wkElem = parent.AppendElement("Risers")
                _risers.AppendXml(wkElem)

                wkElem = parent.AppendElement("UpDowns")
                _upDowns.AppendXml(wkElem)
            End If
            Dim removed As Boolean
            '制御配線が削除できるまでループ
            Do
                removed = False
                For Each obj As ControlWire In _controlWires
                    If obj.Shape IsNot Nothing AndAlso obj.Shape.Vertexes.Count <= 1 Then
                        _sdoPage.Shapes.Remove(obj.Shape, True)
                        _controlWires.Remove(obj)

                        removed = True
                        Exit For
                    End If
                Next
            Loop Until removed = False
            wkElem = parent.AppendElement("ControlWires")
            _controlWires.AppendXml(wkElem)

            wkElem = parent.AppendElement("LinkSystems")
            _linkSystems.AppendXml(wkElem)

            wkElem = parent.AppendElement("ControllerAdaptors")
            _controllerAdaptors.AppendXml(wkElem)

            If _root.HRBoxSupported Then
                wkElem = parent.AppendElement("HRBoxes")
                _hrBoxes.AppendXml(wkElem)
            End If

            If _root.PowerWiringSupported Then
                wkElem = parent.AppendElement("PowerWires")
                _powerWires.AppendXml(wkElem)

                wkElem = parent.AppendElement("PowerSwitches")
                _powerSwitches.AppendXml(wkElem)
            End If

            '2010/01/08 意味のない変更点のみのコメント系全般を消去対象にする
            Dim toDeleteFlag As Boolean = False
            ' The same one-removal-per-pass loop drops comments with no shape, and comments with
            ' empty text that are on _sdoPage. An empty comment whose shape is on another page is
            ' kept.
            Do
                ' The flag is reset at the top of every pass, so the loop repeats only while the
                ' last pass removed something.
                toDeleteFlag = False
                For Each cmt As Comment In _comments
                    If cmt.Shape Is Nothing Then
                        toDeleteFlag = True
                    Else
                        If cmt.Shape.Text.Length = 0 AndAlso _sdoPage.Shapes.Contains(cmt.Shape) Then
                            _sdoPage.Shapes.Remove(cmt.Shape, True)
                            toDeleteFlag = True
                        End If
                    End If

                    If toDeleteFlag Then
                        _comments.Remove(cmt)
                        Exit For
                    End If
                Next
            Loop While toDeleteFlag

            wkElem = parent.AppendElement("FreeTexts")
            _comments.AppendXml(wkElem)

            ' Each floor is written with its key and one PrintRange child, which is what LoadXml's
            ' second floor pass reads back. Every floor that LoadXml builds gets a print range,
            ' from the file or by default.
            If Me.DrawingMode = DrawingModeKeys.平面図 Then
                wkElem = parent.AppendElement("Floors")
                For Each flkvp As KeyValuePair(Of Integer, Floor) In FloorList
                    Dim flelp As XmlElement = XmlTools.AppendElement(wkElem, "Item")
                    flelp.AppendValue("Key", flkvp.Key.ToString())
                    Dim prelp As XmlElement = XmlTools.AppendElement(flelp, "PrintRange")
                    flkvp.Value.PrintRange.AppendXml(prelp)
                Next
            End If

        End Sub

    End Class

End Namespace

' Draws refrigerant tubing automatically for one tubing system on its drawing page. Create clears
' the existing tubing, checks that there is something to connect and measures the extents of the
' outdoor, indoor and ice thermal storage units into the range fields. It then sets the shared
' destination coordinates and calls the layout routine for the system's special type. The range,
' offset and destination fields are instance state that Create writes and the layout routines
' read, so Create's measuring step must come before any routine. BasicAutoTubing draws a short
' stub from each unit pin, joins stubs that end at the same height with horizontal runs and links
' those runs with vertical tubes, then adds solenoid valves and reducers when the outdoor unit
' division calls for them.
Option Strict On

Imports System.Data.OleDb
Imports System.xml
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports Lorvolin.PpgGlobalModule
Imports Belnedex.CadDrawing
Imports Belnedex.DrawingObjects
Imports Belnedex.CadRuntime

Namespace DocumentObjects
    Partial Public Class AutoTubing

        ''' <summary>
        ''' The root supplies the main window's shape wrapper, text and image managers and the
        ''' application mode; the tubing system supplies the units and the page, and receives the
        ''' tubes, valves and reducers created here.
        ''' </summary>
        Protected _root As Root = Nothing
        Protected _ts As TubingSystem = Nothing

        'the distance of the shift operation
        Protected _iuOffsetY As Double = 20
        ''' <summary>
        ''' Stub ends and the outdoor connection height are shifted by these offsets. Create changes
        ''' the indoor offset to 0 and the outdoor offset to 40 for 3-way divisions, and both values
        ''' stay changed on this instance afterwards.
        ''' </summary>
        Protected _ouOffsetY As Double = 20
        Protected _itsuOffsetY As Double = 40

        ''' <summary>
        ''' Filled by Create: _ouDestX is the shared x where horizontal runs end in the overlapping
        ''' layout, and _ouDestY is the height where outdoor tubing joins, set to the outdoor range
        ''' bottom plus _ouOffsetY.
        ''' </summary>
        Protected _ouDestX As Double
        Protected _ouDestY As Double
        Protected _iuDestX As Double

        ''' <summary>
        ''' Double.MaxValue and 0 serve as starting extremes for the min/max comparisons in Create,
        ''' which moves Left and Bottom down and Top and Right up. Create never resets these fields,
        ''' so a second call on the same instance starts from the extents of the first call.
        ''' </summary>
        Protected _ouRangeRect As New SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)
        Protected _iuRangeRect As New SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)
        Protected _itsuRangeRect As New SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)

        ''' <summary>
        ''' Only stores the references; nothing is measured or drawn until Create runs.
        ''' </summary>
        Public Sub New(ByVal root As Root, ByVal ts As TubingSystem)
            _root = root
            _ts = ts
        End Sub

        ''' <summary>
        ''' Returns False only when there is no outdoor unit division or either unit list is empty.
        ''' In every other case it returns True, even when the chosen routine draws nothing, for
        ''' example a type with no Case, a PAC floor duct type outside 国内 mode, or BasicAutoTubing
        ''' stopping on a tall outdoor range.
        ''' </summary>
        Public Overridable Function Create() As Boolean
            Dim specialSystemType As SpecialSystemTypes = SpecialSystemTypes.Basic
            Dim outdoorUnitWidthOffset As Integer = 10

            ' Clearing comes before the guards, so a False return still leaves the page without
            ' tubing objects.
            _ts.Drawing.ClearTubingObjects()

            ' If it isn't necessary 
            If _ts.OutdoorUnitDivision Is Nothing Then
                Return False
            ElseIf _ts.OutdoorUnits.Count = 0 Or _ts.IndoorUnits.Count = 0 Then
                ' This guard makes sure at least one indoor stub is added later, which
                ' BasicAutoTubing relies on when it reads YList.Keys(0).
                Return False
            End If

            ' When the type of Outdoor unit is ThreeWiring(三線結線)
            If _ts.OutdoorUnitDivision.Is3way Then
                ' With a 3-way division, indoor stubs rise a full 100 above the pin instead of 80.
                ' Outdoor stubs end 60 below the pin instead of 80, and _ouDestY sits 40 above the
                ' outdoor bottom.
                _iuOffsetY = 0
                _ouOffsetY = 40
            End If

            ' With one outdoor unit and AllowTriple set, three or four indoor units replace the
            ' system's own special type with Triple or DoubleTwin. The non-short-circuit And
            ' evaluates every operand.
            If _ts.OutdoorUnitDivision.AllowTriple = True And _ts.OutdoorUnits.Count = 1 And _ts.IndoorUnits.Count = 3 Then
                specialSystemType = SpecialSystemTypes.Triple

            ElseIf _ts.OutdoorUnitDivision.AllowTriple = True And _ts.OutdoorUnits.Count = 1 And _ts.IndoorUnits.Count = 4 Then
                specialSystemType = SpecialSystemTypes.DoubleTwin

            Else
                specialSystemType = _ts.SpecialSystemType

            End If


            Dim blockRect As SdoRectangle
            ' The value storing the range of the existence of the outdoor unit
            For Each ou As OutdoorUnit In _ts.OutdoorUnits
                ' Left edges are stored 10 to the right of the block's left and right edges 10 to
                ' the left of the block's right, so each stored range is inset horizontally. Top
                ' and Bottom are taken as they are, and Top is above Bottom.
                blockRect = GetBlockRect(ou.Shape.Pin)
                If blockRect.Left < _ouRangeRect.Left Then _ouRangeRect.Left = blockRect.Left + outdoorUnitWidthOffset
                If blockRect.Top > _ouRangeRect.Top Then _ouRangeRect.Top = blockRect.Top
                If blockRect.Right > _ouRangeRect.Right Then _ouRangeRect.Right = blockRect.Right - outdoorUnitWidthOffset
                If blockRect.Bottom < _ouRangeRect.Bottom Then _ouRangeRect.Bottom = blockRect.Bottom
            Next

            ' The value storing the range of the existence of the indoor unit
            For Each iu As IndoorUnit In _ts.IndoorUnits
                blockRect = GetBlockRect(iu.Shape.Pin)
                If blockRect.Left < _iuRangeRect.Left Then _iuRangeRect.Left = blockRect.Left + outdoorUnitWidthOffset
                If blockRect.Top > _iuRangeRect.Top Then _iuRangeRect.Top = blockRect.Top
                If blockRect.Right > _iuRangeRect.Right Then _iuRangeRect.Right = blockRect.Right - outdoorUnitWidthOffset
                If blockRect.Bottom < _iuRangeRect.Bottom Then _iuRangeRect.Bottom = blockRect.Bottom
            Next

            Dim itsuBlockRect As SdoRectangle
            ' The value storing the range of the existence of the ice thermal storage unit
            For Each itsu As IceThermalStorageUnit In _ts.IceThermalStorageUnits
                itsuBlockRect = GetBlockRect(itsu.Shape.Pin)
                If itsuBlockRect.Left < _itsuRangeRect.Left Then _itsuRangeRect.Left = itsuBlockRect.Left + outdoorUnitWidthOffset
                If itsuBlockRect.Top > _itsuRangeRect.Top Then _itsuRangeRect.Top = itsuBlockRect.Top
                If itsuBlockRect.Right > _itsuRangeRect.Right Then _itsuRangeRect.Right = itsuBlockRect.Right - outdoorUnitWidthOffset
                If itsuBlockRect.Bottom < _itsuRangeRect.Bottom Then _itsuRangeRect.Bottom = itsuBlockRect.Bottom
            Next

            ' The shared x is the smaller of the two stored left edges. For example, an outdoor
            ' left of 110 and an indoor left of 60 give 60, so runs drawn to it reach past every
            ' unit on the left.
            If _ouRangeRect.Left < _iuRangeRect.Left Then
                _ouDestX = _ouRangeRect.Left
            Else
                _ouDestX = _iuRangeRect.Left
            End If


            ' The indoor and outdoor runs end at the same x, so the vertical tubes in the
            ' overlapping layout can meet both groups of runs.
            _iuDestX = _ouDestX

            ' Example: an outdoor range bottom of 400 with an offset of 20 gives 420 (440 with a
            ' 3-way division).
            _ouDestY = _ouRangeRect.Bottom + _ouOffsetY

            ' A type with no Case here draws no tubing.
            Select Case specialSystemType
                Case SpecialSystemTypes.Basic
                    BasicAutoTubing()

                Case SpecialSystemTypes.Triple
                    TripleAutoTubing()

                Case SpecialSystemTypes.DoubleTwin
                    DoubleTwinAutoTubing()

                Case SpecialSystemTypes.EcoIce
                    EcoIceAutoTubing()

                Case SpecialSystemTypes.SuperWMultiIce
                    SuperWMultiIceAutoTubing()
                Case SpecialSystemTypes.GHPTwin
                    GHPTwinAutoTubing()
                Case SpecialSystemTypes.GHPDualTwin
                    GHPDualTwinAutoTubing()
                Case SpecialSystemTypes.PACFloorDuct_1Line
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        PACFloorDuct_1Line_AutoTubing()
                    End If
                Case SpecialSystemTypes.PACFloorDuct_2Line
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        PACFloorDuct_2Line_AutoTubing()
                    End If
            End Select

            Return True
        End Function

        ''' <summary>
        ''' Builds a layout for the basic system type. When the outdoor and indoor groups are side
        ''' by side, all stubs feed one vertical trunk beside the indoor group. When they overlap
        ''' horizontally, outdoor and indoor runs end on one shared x, and vertical tubes join the
        ''' indoor rows to the outdoor height.
        ''' </summary>
        Protected Overridable Sub BasicAutoTubing()
            Dim i, j As Integer
            Dim iuHeightOffset As Integer = 100
            Dim iuYHelfSpan As Integer = 50
            Dim sdoPoint As SdoPoint
            Dim tube As Tube
            Dim plShape As SdoPolylineShape
            ' Maps each stub-end height to the single x its horizontal run starts from. Units
            ' whose stubs end at the same height share one run. Because SortedList keeps keys
            ' ascending, Keys(0) is the lowest height and Keys(Count - 1) is the highest, and the
            ' vertical tubes depend on that.
            Dim YList As New SortedList(Of Double, Double)   'Ver.8.1.1.A
            Dim iuXOffset As Integer = 10

            ' An outdoor range taller than 200 gets a warning and no tubing. The Return also skips
            ' the reducer step at the end, and Create still returns True.
            If _ouRangeRect.Top - _ouRangeRect.Bottom > 200 Then
                System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 20) & vbNewLine & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), System.Windows.Forms.Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Return
            End If

            ' True when the stored outdoor and indoor ranges share no x span, meaning one group
            ' lies wholly to the left or right of the other.
            If _ouRangeRect.Left >= _iuRangeRect.Right Or _ouRangeRect.Right <= _iuRangeRect.Left Then

                'the flag and the dest value for making the vertical tube between the indoorunit and outdoorunit
                Dim isOuIuPosHoriz As Boolean
                Dim iuVerticalTubeDestX As Double

                ' When the outdoor units are on the right side of the indoor units
                If (_ouRangeRect.Left + _ouRangeRect.Right) / 2 > (_iuRangeRect.Left + _iuRangeRect.Right) / 2 Then
                    isOuIuPosHoriz = False
                    iuVerticalTubeDestX = _iuRangeRect.Right + iuXOffset
                Else
                    isOuIuPosHoriz = True
                    iuVerticalTubeDestX = _iuRangeRect.Left + iuXOffset
                End If

                ' tube from the outdoor unit to indoor unit
                For Each ou As OutdoorUnit In _ts.OutdoorUnits
                    ' Each tube is paired both ways with a new right-angle polyline: the shape's
                    ' Tag points to the tube and the tube's Shape points to the shape.
                    tube = _ts.Tubes.Add
                    plShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    plShape.Tag = tube
                    tube.Shape = plShape
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(plShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                    plShape.Vertexes.Add(ou.Shape.Pin)
                    ' Outdoor stubs drop from the pin. For example, pin Y 500 with offset 20 ends
                    ' at 420.
                    sdoPoint = New SdoPoint(ou.Shape.Pin.X, ou.Shape.Pin.Y - iuYHelfSpan * 2 + _ouOffsetY)
                    plShape.Vertexes.Add(sdoPoint)

                    plShape.Refresh()

                    ' For each height, the x kept is the one farthest from the trunk: the smallest
                    ' x when the outdoor units are on the left, the largest when they are on the
                    ' right. That lets the one run at that height pass every stub.
                    If Not YList.ContainsKey(sdoPoint.Y) Then
                        YList.Add(sdoPoint.Y, sdoPoint.X)

                    Else

                        If isOuIuPosHoriz Then
                            If sdoPoint.X < YList.Item(sdoPoint.Y) Then
                                YList.Item(sdoPoint.Y) = sdoPoint.X
                            End If
                        Else
                            If sdoPoint.X > YList.Item(sdoPoint.Y) Then
                                YList.Item(sdoPoint.Y) = sdoPoint.X
                            End If
                        End If
                    End If
                Next

                For Each iu As IndoorUnit In _ts.IndoorUnits
                    Dim indoorUnitRect As SdoRectangle = GetBlockRect(iu.Shape.Pin)

                    tube = _ts.Tubes.Add
                    plShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    plShape.Tag = tube
                    tube.Shape = plShape
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(plShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                    ' This is added for the special shape to support either poly or right polylineShape
                    plShape.Vertexes.Add(iu.Shape.Pin)

                    ' Indoor stubs rise from the pin. For example, pin Y 300 ends at 380, or at
                    ' 400 with a 3-way division.
                    sdoPoint = New SdoPoint(iu.Shape.Pin.X, iu.Shape.Pin.Y + iuHeightOffset - _iuOffsetY)
                    plShape.Vertexes.Add(sdoPoint)

                    plShape.Refresh()

                    ' The indoor units lie on the other side of the trunk from the outdoor units,
                    ' so the farthest-x rule is the reverse of the outdoor one.
                    If Not YList.ContainsKey(sdoPoint.Y) Then
                        YList.Add(sdoPoint.Y, sdoPoint.X)
                    Else
                        If isOuIuPosHoriz Then
                            If sdoPoint.X > YList(sdoPoint.Y) Then
                                YList.Item(sdoPoint.Y) = sdoPoint.X
                            End If
                        Else
                            If sdoPoint.X < YList(sdoPoint.Y) Then
                                YList.Item(sdoPoint.Y) = sdoPoint.X
                            End If
                        End If
                    End If

                    ' Adding a solenoid valve
                    If _ts.OutdoorUnitDivision.Is3way Then
                        Dim solenoidValve As SolenoidValve = _ts.SolenoidValves.Add
                        ' The valve image is placed 40 below the end of the indoor stub.
                        Dim sdoImageShape As SdoImageShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_ts.SdoPage.Shapes, New SdoPoint(sdoPoint.X, sdoPoint.Y - 40), "solenoid_valve", ObjectTypeKeys.電磁弁, ReservedLayerKeys.Accessories)
                        solenoidValve.Shape = sdoImageShape
                        sdoImageShape.Tag = solenoidValve
                    End If
                Next

                'connecting the horizontal tube
                For i = 0 To YList.Count - 1
                    ' One horizontal tube per recorded height, running from the farthest x to the
                    ' trunk x.
                    tube = _ts.Tubes.Add
                    plShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    plShape.Tag = tube
                    tube.Shape = plShape
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(plShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                    plShape.Vertexes.Add(YList.Values(i), YList.Keys(i))    'The start point
                    plShape.Vertexes.Add(iuVerticalTubeDestX, YList.Keys(i))    'The end point

                    plShape.Refresh()
                Next

                ' The vertical tube start from here
                tube = _ts.Tubes.Add
                ' The trunk runs from the lowest to the highest recorded height. Outdoor and
                ' indoor heights share YList, so the trunk crosses every run. With a single height
                ' it has zero length.
                plShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                plShape.Tag = tube
                tube.Shape = plShape
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(plShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                plShape.Vertexes.Add(iuVerticalTubeDestX, YList.Keys(0))    'The start point
                plShape.Vertexes.Add(iuVerticalTubeDestX, YList.Keys(YList.Count - 1))  'The end point

                plShape.Refresh()

            Else ' When the outdoor units and the indoor units overlap horizontally

                ' tube from the outdoor unit
                For Each ou As OutdoorUnit In _ts.OutdoorUnits

                    tube = _ts.Tubes.Add
                    plShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    plShape.Tag = tube
                    tube.Shape = plShape
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(plShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                    ' This is added for the special shape to support either poly or right polylineShape
                    plShape.Vertexes.Add(ou.Shape.Pin)


                    ' Overlapping layout: outdoor stubs are the same as in the side-by-side case,
                    ' but their heights are collected on their own first.
                    sdoPoint = New SdoPoint(ou.Shape.Pin.X, ou.Shape.Pin.Y - iuYHelfSpan * 2 + _ouOffsetY)
                    plShape.Vertexes.Add(sdoPoint)

                    plShape.Refresh()

                    ' The largest x is kept for each height, because the runs go left to _ouDestX,
                    ' the leftmost stored edge, and so cover every stub at that height.
                    If Not YList.ContainsKey(sdoPoint.Y) Then
                        YList.Add(sdoPoint.Y, sdoPoint.X)
                    Else
                        If sdoPoint.X > YList.Item(sdoPoint.Y) Then
                            YList.Item(sdoPoint.Y) = sdoPoint.X
                        End If
                    End If

                Next

                i = 0
                For i = 0 To YList.Count - 1
                    'horizontal tube from the outdoor unit tubes
                    tube = _ts.Tubes.Add
                    plShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    plShape.Tag = tube
                    tube.Shape = plShape
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(plShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                    plShape.Vertexes.Add(YList.Values(i), YList.Keys(i))    'The start point
                    plShape.Vertexes.Add(_ouDestX, YList.Keys(i))    'The end point

                    plShape.Refresh()
                Next

                ' Emptied so the indoor rows are gathered apart from the outdoor rows, and the
                ' vertical tubes below look only at indoor heights.
                YList.Clear()
                For Each iu As IndoorUnit In _ts.IndoorUnits
                    Dim indoorUnitRect As SdoRectangle = GetBlockRect(iu.Shape.Pin)

                    tube = _ts.Tubes.Add
                    plShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    plShape.Tag = tube
                    tube.Shape = plShape
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(plShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                    ' This is added for the special shape to support either poly or right polylineShape
                    plShape.Vertexes.Add(iu.Shape.Pin)

                    sdoPoint = New SdoPoint(iu.Shape.Pin.X, iu.Shape.Pin.Y + iuHeightOffset - _iuOffsetY)
                    plShape.Vertexes.Add(sdoPoint)
                    plShape.Refresh()

                    If Not YList.ContainsKey(sdoPoint.Y) Then
                        YList.Add(sdoPoint.Y, sdoPoint.X)
                    Else
                        If sdoPoint.X > YList.Item(sdoPoint.Y) Then
                            YList.Item(sdoPoint.Y) = sdoPoint.X
                        End If
                    End If

                    ' Here, adding the solenoid valve
                    If _ts.OutdoorUnitDivision.Is3way Then
                        Dim solenoidValve As SolenoidValve = _ts.SolenoidValves.Add
                        Dim sdoImageShape As SdoImageShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_ts.SdoPage.Shapes, New SdoPoint(sdoPoint.X, sdoPoint.Y - 40), "solenoid_valve", ObjectTypeKeys.電磁弁, ReservedLayerKeys.Accessories)
                        solenoidValve.Shape = sdoImageShape
                        sdoImageShape.Tag = solenoidValve
                    End If
                Next

                ' The position setting for outdoor unit is not always x, y

                For i = 0 To YList.Count - 1
                    ' The indoor runs end at _iuDestX, which equals _ouDestX, so indoor and
                    ' outdoor runs line up on the same vertical.
                    tube = _ts.Tubes.Add
                    plShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    plShape.Tag = tube
                    tube.Shape = plShape
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(plShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                    plShape.Vertexes.Add(YList.Values(i), YList.Keys(i))    'The start point
                    plShape.Vertexes.Add(_iuDestX, YList.Keys(i))    'The end point

                    plShape.Refresh()
                Next

                ' If the outdoor joining height lies within the span of the indoor rows, two tubes
                ' are drawn: one from the lowest row and one from the highest, both ending at that
                ' height. Together they cross every row. Example: rows at 300 and 500 with
                ' _ouDestY 420.
                If _ouDestY >= YList.Keys(0) And _ouDestY <= YList.Keys(YList.Count - 1) Then
                    'OUy座標がIDの一番上と下の間にある場合
                    For i = 0 To 1
                        If i = 0 Then j = 0 Else j = YList.Count - 1

                        tube = _ts.Tubes.Add
                        plShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                        plShape.Tag = tube
                        tube.Shape = plShape
                        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(plShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                        plShape.Vertexes.Add(_iuDestX, YList.Keys(j))    'スタート座標
                        plShape.Vertexes.Add(_iuDestX, _ouRangeRect.Bottom + _ouOffsetY)  'エンド座標

                        If _iuRangeRect.Left <> _ouDestX Then
                            '室内機が縦管から右２／３のところにいる場合判定
                            plShape.Vertexes.Add(_ouDestX, _ouRangeRect.Bottom + _ouOffsetY)
                        End If
                        plShape.Refresh()
                    Next
                Else

                    j = 0
                    ' Otherwise a single tube starts from the row farthest from the outdoor units:
                    ' the highest row when the outdoor bottom is below the lowest row, and the
                    ' lowest row otherwise. Example: rows at 300 and 500 with _ouDestY 700 start
                    ' at 300 and rise to 700, crossing 500.
                    If _ouRangeRect.Bottom < YList.Keys(j) Then j = YList.Count - 1
                    tube = _ts.Tubes.Add
                    plShape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                    plShape.Tag = tube
                    tube.Shape = plShape
                    _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(plShape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

                    plShape.Vertexes.Add(_iuDestX, YList.Keys(j))    'スタート座標
                    plShape.Vertexes.Add(_iuDestX, _ouRangeRect.Bottom + _ouOffsetY)  'エンド座標

                    If _iuRangeRect.Left <> _ouDestX Then
                        '室内機が縦管から右２／３のところにいる場合判定
                        plShape.Vertexes.Add(_ouDestX, _ouRangeRect.Bottom + _ouOffsetY)
                    End If
                    plShape.Refresh()


                End If

            End If

            ' DetactorユニットがＨＰ同時の場合、OuとIuに合わせて自動にレデューサーを生成する
            If _ts.OutdoorUnitDivision.AutoCreationReducer = True Then
                ' Reducers are added only for outdoor units that have a Master with a positive
                ' ReducerGasPipeSize. Each is a 15 by 15 image placed 30 below the unit's pin, on
                ' the Accessories layer.
                For Each ou As OutdoorUnit In _ts.OutdoorUnits
                    ' Reducerの生成
                    If Not ou.Master Is Nothing AndAlso ou.Master.ReducerGasPipeSize > 0 Then
                        Dim smReducer As Reducer = _ts.Reducers.Add
                        Dim temPoint As SdoPoint = New SdoPoint(ou.Shape.Pin.X, ou.Shape.Pin.Y - 30)
                        Dim sdoImageShape As SdoImageShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_ts.SdoPage.Shapes, _
                                                                                                             temPoint, _
                                                                                                             New SdoSize(15, 15), _
                                                                                                             _root.ImageManager.GetImage("reducer_top"), _
                                                                                                             Lorvolin.PpgGlobalModule.ObjectTypeKeys.レデューサー, _
                                                                                                             Lorvolin.PpgGlobalModule.ReservedLayerKeys.Accessories, _
                                                                                                             "")
                        smReducer.Shape = sdoImageShape
                        sdoImageShape.Tag = smReducer
                        sdoImageShape.Refresh()
                    End If
                Next
            End If
        End Sub

    End Class
End Namespace

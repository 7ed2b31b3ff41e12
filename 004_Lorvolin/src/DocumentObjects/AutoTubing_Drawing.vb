' Generates refrigerant tubing drawings for a tubing system, extending the AutoTubing base with a
' floor-by-floor layout. Create clears the existing tubing objects and checks that the system has
' an outdoor unit division and at least one outdoor and one indoor unit. It then takes one of two
' paths: a single-floor triple or double twin layout when there is one outdoor unit with three or
' four indoor units, or basic tubing on every floor. Before each layout, SetFloorRanges fills the
' shared bounding rectangles and start coordinates for the current floor, which the layout
' routines then read. CreateRiser adds linked riser symbols across floors, and compareOu and
' compareIu order units by vertical pin position.
Namespace DocumentObjects
Partial Public Class AutoTubing_Drawing
    Inherits AutoTubing

    ''' <summary>
    ''' The floor and page being laid out. Create sets them before each SetFloorRanges and layout
    ''' call, and every range computation picks units by comparing their Floor with _currentFloor by
    ''' reference.
    ''' </summary>
    Private _currentFloor As Floor = Nothing
    Private _currentPage As Belnedex.DrawingObjects.SdoPage = Nothing
    Private _IsOutdoorUnitOnCurrentFloor As Boolean = False ''現在フロアに室外機あり
    Private _needRiserFloors As New List(Of Floor) ''ライザー必要フロアリスト
    ''' <summary>
    ''' Starts as an inverted sentinel rectangle (Left at Double.MaxValue, Top at 0, Right at 0,
    ''' Bottom at Double.MaxValue) so that the first riser found replaces every edge. On a floor
    ''' with no riser it stays that way.
    ''' </summary>
    Protected _riserRangeRect As New SdoRectangle(Double.MaxValue, 0.0, 0.0, Double.MaxValue) ''ライザーの領域
    Private _putTogetherIndoorUnit As Double = 0.0 ''分岐までの最大距離

    Public Sub New(ByVal root As Root, ByVal ts As TubingSystem)
        MyBase.New(root, ts)
        Me._iuOffsetY = -200.0#
        Me._ouOffsetY = 0.0#
        Me._itsuOffsetY = 400.0#
        ' Offsets and branch distance are in drawing units. Of these, SetFloorRanges reads
        ' _ouOffsetY, adding it to the outdoor-unit bottom edge to get _ouDestY.
        Me._putTogetherIndoorUnit = 500.0#
    End Sub

    ''' <summary>
    ''' 冷媒管を生成する
    ''' </summary>
    Public Overrides Function Create() As Boolean
        ' Defaults to the active floor, but the triple and twin branch switches to the outdoor
        ' unit's floor before drawing.
        Me._currentFloor = Me._ts.ActiveFloor
        Me._currentPage = Me._currentFloor.Page

        ''冷媒管オブジェクト削除
        Me._ts.Drawing.ClearTubingObjects()

        ' Existing tubing objects are already cleared before these checks, so a False return
        ' leaves the drawing with no tubing.
        If Me._ts.OutdoorUnitDivision Is Nothing Then
            Return False
        End If
        If (Me._ts.OutdoorUnits.Count = 0) Or Me._ts.IndoorUnits.Count = 0 Then
            Return False
        End If

        ' Both alternatives require AllowTriple and exactly one outdoor unit, and they differ only
        ' in the indoor count: 3 leads to TripleAutoTubing and 4 to DoubleTwinAutoTubing. Any
        ' other combination, for example one outdoor unit with two indoor units, falls through to
        ' the per-floor path.
        If ((Me._ts.OutdoorUnitDivision.AllowTriple And Me._ts.OutdoorUnits.Count = 1 And Me._ts.IndoorUnits.Count = 3) _
                OrElse (Me._ts.OutdoorUnitDivision.AllowTriple And Me._ts.OutdoorUnits.Count = 1 And Me._ts.IndoorUnits.Count = 4)) Then
            Dim specialSystemType As SpecialSystemTypes = Me._ts.SpecialSystemType
            ' The triple or double twin layout is drawn on the outdoor unit's floor page; with an indoor unit on
            ' another floor the refusal is told, as the other plan layouts that it can't tube.
            Me._currentFloor = Me._ts.OutdoorUnits.ItemAt(0).Floor
            Me._currentPage = Me._currentFloor.Page
            Dim onOtherFloor As Boolean = False
            For Each iu As IndoorUnit In Me._ts.IndoorUnits
                If iu.Floor IsNot Me._currentFloor Then onOtherFloor = True
            Next
            ' When any indoor unit is on another floor, only the warning is shown and nothing is
            ' drawn, yet Create still returns True.
            If onOtherFloor Then
                MessageBox.Show(_root.TextManager.GetText(5017) & vbCrLf & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                Call SetFloorRanges()
                If Me._ts.IndoorUnits.Count = 3 Then Call TripleAutoTubing() Else Call DoubleTwinAutoTubing()
                ' Groups the polygon shapes on the refrigerant tubing layer of the page that was
                ' just drawn.
                Me._root.MainWindow.SdoWrapper.CollectPolygonShapes(Me._currentPage.Shapes, ReservedLayerKeys.RefrigerantTubing, Nothing, Me._currentFloor)
            End If

        Else

            ''ライザー管の必要なフロアをリストアップする
            Me._needRiserFloors.Clear()
            ' Each floor is added once, in first-seen order, with outdoor-unit floors ahead of
            ' floors that hold only indoor units. The list is cleared and refilled on every Create
            ' call.
            For Each ou As OutdoorUnit In Me._ts.OutdoorUnits
                If Not Me._needRiserFloors.Contains(ou.Floor) Then
                    Me._needRiserFloors.Add(ou.Floor)
                End If
            Next
            For Each iu As IndoorUnit In Me._ts.IndoorUnits
                If Not Me._needRiserFloors.Contains(iu.Floor) Then
                    Me._needRiserFloors.Add(iu.Floor)
                End If
            Next

            ''全フロアをチェック
            For Each item In Me._ts.FloorList
                ' Every floor in FloorList is processed, including floors with no units. On those
                ' floors SetFloorRanges leaves the range rectangles at their sentinel values.
                Me._currentFloor = item.Value
                Me._currentPage = Me._currentFloor.Page
                Call SetFloorRanges()


                Call BasicAutoTubing()

                ''グルーピング
                Me._root.MainWindow.SdoWrapper.CollectPolygonShapes(Me._currentPage.Shapes, ReservedLayerKeys.RefrigerantTubing, Nothing, Me._currentFloor)
            Next item

        End If

        Return True
    End Function

    ''' <summary>
    ''' Sets the ranges and start points of the units and risers on the current floor.
    ''' </summary>
    Private Sub SetFloorRanges()
            ' Reset for each floor so the flag reflects only the floor now in _currentFloor.
            Me._IsOutdoorUnitOnCurrentFloor = False

            ''現在フロア上に存在する左上の室外機を探し出す
            Me._ouRangeRect = New SdoRectangle(Double.MaxValue, 0.0, 0.0, Double.MaxValue)
            For Each ou As OutdoorUnit In Me._ts.OutdoorUnits
                If ou.Floor Is Me._currentFloor Then
                    Me._IsOutdoorUnitOnCurrentFloor = True


                    ''外形サイズ取得(SdoPin.ToPointではなく、GetBlokRect_Captureを使用するように修正)
                    Dim ouItemRect As SdoRectangle = GetBlokRect_Capture(Me._currentPage.Shapes.Item(ou.Shape.Key).Pin)

                    ' Grows the union box: Left and Bottom take the minimum and Top and Right the
                    ' maximum, because Top is the larger Y in this coordinate system. The outdoor
                    ' unit's pin is read through the current page's shape collection by key, while
                    ' indoor and ice storage units use their own shape pins.
                    If Me._ouRangeRect.Left > ouItemRect.Left Then Me._ouRangeRect.Left = ouItemRect.Left
                    If Me._ouRangeRect.Top < ouItemRect.Top Then Me._ouRangeRect.Top = ouItemRect.Top
                    If Me._ouRangeRect.Right < ouItemRect.Right Then Me._ouRangeRect.Right = ouItemRect.Right
                    If Me._ouRangeRect.Bottom > ouItemRect.Bottom Then Me._ouRangeRect.Bottom = ouItemRect.Bottom

                End If
            Next

            ''ライザーの領域を決める
            Me._riserRangeRect = New SdoRectangle(Double.MaxValue, 0.0, 0.0, Double.MaxValue)
            For Each r As Riser In Me._ts.Risers
                If r.Floor Is Me._currentFloor Then
                    ''ライザーの領域を決める

                    Dim riserItemRect As New SdoRectangle(r.Shape.Pin.X - 300.0#, r.Shape.Pin.Y + 300.0#, r.Shape.Pin.X + 300.0#, r.Shape.Pin.Y - 300.0#)
                    ' Each riser counts as a 600 by 600 square centred on its pin. A pin at (1000,
                    ' 2000) gives Left 700, Top 2300, Right 1300 and Bottom 1700, with Top above
                    ' Bottom because Y grows upward.
                    If riserItemRect.Left < Me._riserRangeRect.Left Then Me._riserRangeRect.Left = riserItemRect.Left
                    If riserItemRect.Top > Me._riserRangeRect.Top Then Me._riserRangeRect.Top = riserItemRect.Top
                    If riserItemRect.Right > Me._riserRangeRect.Right Then Me._riserRangeRect.Right = riserItemRect.Right
                    If riserItemRect.Bottom < Me._riserRangeRect.Bottom Then Me._riserRangeRect.Bottom = riserItemRect.Bottom
                End If

            Next

            ''現在フロア上に存在する左上の室内機を探し出す
            Me._iuRangeRect = New SdoRectangle(Double.MaxValue, 0.0, 0.0, Double.MaxValue)
            For Each iu As IndoorUnit In Me._ts.IndoorUnits
                If iu.Floor Is Me._currentFloor Then

                    ''外形サイズ取得(SdoPin.ToPointではなく、GetBlokRect_Captureを使用するように修正)
                    Dim iuItemRect As SdoRectangle = GetBlokRect_Capture(iu.Shape.Pin)

                    If Me._iuRangeRect.Left > iuItemRect.Left Then Me._iuRangeRect.Left = iuItemRect.Left
                    If Me._iuRangeRect.Top < iuItemRect.Top Then Me._iuRangeRect.Top = iuItemRect.Top
                    If Me._iuRangeRect.Right < iuItemRect.Right Then Me._iuRangeRect.Right = iuItemRect.Right
                    If Me._iuRangeRect.Bottom > iuItemRect.Bottom Then Me._iuRangeRect.Bottom = iuItemRect.Bottom

                End If
            Next

            ''現在フロア上に存在する左上の氷蓄熱を探し出す
            Me._itsuRangeRect = New SdoRectangle(Double.MaxValue, 0.0, 0.0, Double.MaxValue)
            For Each itsu As IceThermalStorageUnit In Me._ts.IceThermalStorageUnits
                If itsu.Floor Is Me._currentFloor Then

                    ''外形サイズ取得(SdoPin.ToPointではなく、GetBlokRect_Captureを使用するように修正)
                    Dim itsuItemRect As SdoRectangle = GetBlokRect_Capture(itsu.Shape.Pin)

                    If Me._itsuRangeRect.Left > itsuItemRect.Left Then Me._itsuRangeRect.Left = itsuItemRect.Left
                    If Me._itsuRangeRect.Top < itsuItemRect.Top Then Me._itsuRangeRect.Top = itsuItemRect.Top
                    If Me._itsuRangeRect.Right < itsuItemRect.Right Then Me._itsuRangeRect.Right = itsuItemRect.Right
                    If Me._itsuRangeRect.Bottom > itsuItemRect.Bottom Then Me._itsuRangeRect.Bottom = itsuItemRect.Bottom

                End If
            Next

            ''室外機の配管の開始点は、室内機もしくは氷蓄熱ユニットの左側の開始点とする
            If Me._ouRangeRect.Left < Me._iuRangeRect.Left Then Me._ouDestX = Me._ouRangeRect.Left Else Me._ouDestX = Me._iuRangeRect.Left
            ' The X chosen above is the smaller of the outdoor and indoor left edges. On a floor
            ' with no outdoor unit, the outdoor Left is still Double.MaxValue, so the indoor edge
            ' is used. Indoor tubing starts at the same X.
            Me._iuDestX = Me._ouDestX

            ' With no outdoor unit on the floor, Bottom is still Double.MaxValue, so _ouDestY
            ' carries a placed position only when _IsOutdoorUnitOnCurrentFloor is True.
            Me._ouDestY = Me._ouRangeRect.Bottom + Me._ouOffsetY
    End Sub
    ''' <summary>
    ''' Adds a linked pair of risers at the same point on rsFloor and pairRsFloor, plus a riser on
    ''' every floor between them, then refreshes riser states and information labels. The two ends
    ''' point at each other through ConnectedRiser, and intermediate risers point at the start
    ''' riser.
    ''' </summary>
    Private Sub CreateRiser(ByVal rsPoint As Belnedex.DrawingObjects.SdoPoint, ByVal rsFloor As Floor, ByVal pairRsFloor As Floor)
        ''始点フロアにライザー追加
        Dim rs1 As Riser = Me._ts.Risers.Add()
        rs1.RiserName = Me._ts.RiserBaseName
        rs1.Floor = rsFloor

        ' When the system has no base name yet, one is fetched from the owner collection and
        ' stored on the system, so the end riser and any intermediate risers carry it.
        If Me._ts.RiserBaseName = "" Then
            Me._ts.RiserBaseName = Me._ts.OwnerCollection.GetBaseRiserName(Me._ts)
        End If

        ''終点フロアにライザー追加
        Dim rs2 As Riser = Me._ts.Risers.Add()
        rs2.RiserName = Me._ts.RiserBaseName
        rs2.Floor = pairRsFloor
        ' The symbol is placed on the page of the riser's own floor, at the same rsPoint used for
        ' the start riser.
        rs2.Shape = Me._root.MainWindow.SdoWrapper.CreateSimbolShapes(rs2.Floor.Page, ObjectTypeKeys.ライザー, rsPoint, 0, ReservedLayerKeys.Accessories)
        rs2.Shape.Tag = rs2
        rs2.ConnectedRiser = rs1

        rs1.Shape = Me._root.MainWindow.SdoWrapper.CreateSimbolShapes(rsFloor.Page, ObjectTypeKeys.ライザー, rsPoint, 0, ReservedLayerKeys.Accessories)
        rs1.Shape.Tag = rs1
        rs1.ConnectedRiser = rs2

        ''上の階1個とびのとき
        ''中間にライザーを追加する    2019  08 12
        Dim index_start As Integer = Me._ts.GetFloorIndexFromAsignedFloors(rs1.Floor)
        Dim index_crnt As Integer = Me._ts.GetFloorIndexFromAsignedFloors(rs2.Floor)
        ' Adjacent floors (an index difference of 1) need no intermediate risers. For indices 1
        ' and 4, ct counts positions in FloorList and the floors at positions 2 and 3 receive
        ' risers. This relies on the assigned-floor indices matching positions in FloorList.
        If Math.Abs(index_start - index_crnt) > 1 Then
            Dim ct As Integer = 0
            For Each floor As Floor In Me._ts.FloorList.Values
                If ct > Math.Min(index_start, index_crnt) AndAlso ct < Math.Max(index_start, index_crnt) Then
                    Dim rs3 As Riser = Me._ts.Risers.Add()
                    rs3.RiserName = Me._ts.RiserBaseName
                    rs3.Floor = floor
                    rs3.Shape = Me._root.MainWindow.SdoWrapper.CreateSimbolShapes(rs3.Floor.Page, ObjectTypeKeys.ライザー, rsPoint, 2, ReservedLayerKeys.Accessories)
                    rs3.Shape.Tag = rs3
                    rs3.ConnectedRiser = rs1
                End If
                ct += 1
            Next
        End If

        ' Runs only after every riser of this call has been added, so the states are computed over
        ' the full set.
        Me._ts.Risers.RefreshRiserStates()

        ''情報ラベルの配置
        Me._ts.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
    End Sub

    ''' <summary>
    ''' 室外機比較
    ''' </summary>
    ''' <param name="x">室外機x</param>
    ''' <param name="y">室外機y</param>
    ''' <returns>　　値が0の場合、xはyと等しい
    ''' 　　値が0未満の場合、xはyより小さい
    ''' 　　値が0より大きい場合、xはyより大きい</returns>
    ''' <remarks></remarks>
    Protected Function compareOu(ByVal x As OutdoorUnit, ByVal y As OutdoorUnit) As Integer
        ' Orders by pin Y ascending, and reports the pair as equal when either unit has no shape.
        ' The signature fits a Comparison(Of OutdoorUnit) for List.Sort.
        If x.Shape IsNot Nothing AndAlso y.Shape IsNot Nothing Then
            If x.Shape.Pin.Y > y.Shape.Pin.Y Then Return 1
            If x.Shape.Pin.Y < y.Shape.Pin.Y Then Return -1
            Return 0
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' 室内機比較
    ''' </summary>
    ''' <param name="x">室内機x</param>
    ''' <param name="y">室内機y</param>
    ''' <returns>　　値が0の場合、xはyと等しい
    ''' 　　値が0未満の場合、xはyより小さい
    ''' 　　値が0より大きい場合、xはyより大きい</returns>
    ''' <remarks></remarks>
    Protected Function compareIu(ByVal x As IndoorUnit, ByVal y As IndoorUnit) As Integer
        ' Applies the same Y ordering as compareOu to indoor units, including treating a missing
        ' shape as equal.
        If x.Shape IsNot Nothing AndAlso y.Shape IsNot Nothing Then
            If x.Shape.Pin.Y > y.Shape.Pin.Y Then Return 1
            If x.Shape.Pin.Y < y.Shape.Pin.Y Then Return -1
            Return 0
        Else
            Return 0
        End If
    End Function

End Class
End Namespace

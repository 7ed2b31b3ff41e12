Imports Lorvolin.DocumentObjects
Imports Belnedex.DrawingObjects

Partial Public Class PPGDSSdoWrapper

#Region "イベント型"
    Public Delegate Sub ActionModeChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub ShowContextMenuEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Delegate Sub ShowCapacityErrorContextMenuEventHandler(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal obj As Object)
    Public Delegate Sub ZoomChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub ShapeSelectedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub RefreshResultEventHandler()
    Public Delegate Sub RefreshToolBoxEventHandler()
    Public Delegate Sub RefreshStatusMessageEventHandler(ByVal message As String)
#End Region

    ''' <summary>
    ''' 入力中の操作. Normal is 1 and System names the same value: the overrides of
    ''' RefreshInformationLayer default to Normal, System and 1, which must all be one value.
    ''' </summary>
    Public Enum SdoWrapperActionModeKeys
        Normal = 1
        System = Normal
        配管長入力
        配管径入力
        分岐管選択
        高低差入力
        ガス管弁キット入力
        ボールバルブ入力
        EEEバルブ入力
        テキスト入力
        フリーライン入力
        フリー円弧入力
        リンク入力
        印刷範囲
        ライザー
        配管立上り立下がり
    End Enum

    ''' <summary>
    ''' Starts placing a user shape from the tool box. Each drawing mode places shapes its own
    ''' way, so the wrappers of both modes override this; the base places nothing.
    ''' </summary>
    Public Overridable Sub StartUserShapeMode(ByVal baseObject As Object)
    End Sub

    ''' <summary>
    ''' Builds the symbol of a riser or an up/down point as one group at pt. kind picks the
    ''' variant: for an up/down 0 is a rise (dot) and 1 a fall (cross); for a riser 0 is a plain
    ''' ring, 1 a ring with a dot and 2 a ring with a cross.
    ''' </summary>
    Public Function CreateSimbolShapes(ByVal page As SdoPage, ByVal objectType As ObjectTypeKeys, ByVal pt As SdoPoint, ByVal kind As Integer, ByVal layerKey As ReservedLayerKeys) As SdoGroupShape
        Dim r As Double = If(objectType = ObjectTypeKeys.ライザー, 100.0R, 75.0R)
        Dim children As New SdoShapeList()
        children.Add(page.Shapes.AddCircle(pt, r, layerKey))
        Dim dot As Boolean = (objectType = ObjectTypeKeys.ライザー AndAlso kind = 1) OrElse (objectType <> ObjectTypeKeys.ライザー AndAlso kind = 0)
        Dim cross As Boolean = (objectType = ObjectTypeKeys.ライザー AndAlso kind = 2) OrElse (objectType <> ObjectTypeKeys.ライザー AndAlso kind <> 0)
        If dot Then
            Dim c As SdoCircleShape = page.Shapes.AddCircle(pt, r / 4.0R, layerKey)
            c.FillDraw = True
            c.FillColor = If(c.LineColor.IsEmpty, Color.Black, c.LineColor)
            c.Refresh()
            children.Add(c)
        End If
        If cross Then
            Dim d As Double = r / Math.Sqrt(2.0R)
            children.Add(page.Shapes.AddLine(pt.X - d, pt.Y - d, pt.X + d, pt.Y + d, layerKey))
            children.Add(page.Shapes.AddLine(pt.X - d, pt.Y + d, pt.X + d, pt.Y - d, layerKey))
        End If
        Dim group As SdoGroupShape = page.Shapes.AddGroup(children, layerKey)
        ' The group carries its type until the riser or up/down it stands for takes the tag.
        group.Tag = objectType
        group.Refresh()
        Return group
    End Function

    ''' <summary>
    ''' Puts an up/down point on the tube at pt: the tube ends there and a new tube of its kind
    ''' goes on from it, as the connection search and the deletion of a tube link them (tube,
    ''' up/down, tube). Returns False when pt is not on the tube or is one of its ends.
    ''' </summary>
    Public Function RefreshUpDown(ByVal tube As Tube, ByVal pt As SdoPoint) As Boolean
        If tube Is Nothing OrElse tube.Shape Is Nothing Then Return False
        Dim line As SdoShape = tube.Shape
        Dim onVertex As Boolean = False
        Dim index As Integer = PointOnSdoPolyline(pt, line, onVertex)
        If index < 0 OrElse index = line.Vertexes.Count - 1 OrElse (onVertex AndAlso index = 0) Then Return False
        Dim drawn As Double = line.Length()
        Dim rest As Tube = _activeSystem.Tubes.Add
        rest.Import(tube, False)
        rest.Floor = tube.Floor
        rest.Shape = tube.Floor.Page.Shapes.AddPolyline(-1)
        Dim restLine As SdoShape = rest.Shape
        restLine.Import(line)
        restLine.Vertexes.Clear()
        restLine.Vertexes.Add(pt)
        For i As Integer = index + 1 To line.Vertexes.Count - 1
            restLine.Vertexes.Add(line.Vertexes.Item(i))
        Next
        restLine.Tag = rest
        restLine.Refresh()
        line.Vertexes.Remove(index + 1, line.Vertexes.Count - index - 1)
        If Not onVertex Then line.Vertexes.Add(pt)
        line.Refresh()
        tube.RefreshLength()
        rest.RefreshLength()
        ' An entered length is shared in proportion to the drawn pieces.
        If tube.IsDirectInput AndAlso drawn > 0 Then
            rest.Length = Math.Round(tube.Length * restLine.Length() / drawn, 2, MidpointRounding.AwayFromZero)
            tube.Length -= rest.Length
        End If
        Return True
    End Function

    ''' <summary>
    ''' Splits the tube's length at each up/down point lying on it, in proportion to the drawn
    ''' distance from the tube's start.
    ''' </summary>
    Public Sub RefreshTubeConnectedUpDown(ByVal tube As Tube)
        If tube Is Nothing OrElse tube.Shape Is Nothing Then Return
        Dim line As SdoShape = tube.Shape
        Dim total As Double = line.Length()
        If total <= 0 Then Return
        For Each ud As UpDown In _activeSystem.UpDowns
            If ud.Shape Is Nothing OrElse ud.Floor IsNot tube.Floor Then Continue For
            Dim pin As SdoPoint = ud.Shape.Pin
            Dim index As Integer = PointOnSdoPolyline(pin, line)
            If index < 0 Then Continue For
            Dim upstream As Double = 0
            For i As Integer = 0 To Math.Min(index, line.Vertexes.Count - 1) - 1
                upstream += Distance(line.Vertexes.Item(i), line.Vertexes.Item(i + 1))
            Next
            If index < line.Vertexes.Count - 1 Then upstream += Distance(line.Vertexes.Item(index), pin)
            ud.UpStreamLength = CDec(tube.Length * upstream / total)
            ud.DownStreamLength = CDec(tube.Length) - ud.UpStreamLength
        Next
    End Sub

    Private Shared Function Distance(ByVal p1 As SdoPoint, ByVal p2 As SdoPoint) As Double
        Return Math.Sqrt((p1.X - p2.X) ^ 2 + (p1.Y - p2.Y) ^ 2)
    End Function

#Region "AHUキット"
    ''' <summary>AHU kit indoor units may not be mixed with other indoor units in one system.</summary>
    Public Function AHUcombinationCheck(ByVal ts As TubingSystem) As Boolean
        Dim ahu As Integer = 0
        For Each iu As IndoorUnit In ts.IndoorUnits
            If iu.MasterDivision IsNot Nothing AndAlso iu.MasterDivision.AHUkitFlg Then ahu += 1
        Next
        Return ahu = 0 OrElse ahu = ts.IndoorUnits.Count
    End Function

    ''' <summary>An AHU kit takes a single outdoor unit, not a set of several.</summary>
    Public Function AHUhorizonCheck(ByVal ts As TubingSystem) As Boolean
        Return ts.OutdoorUnits.Count <= 1
    End Function

    ''' <summary>The outdoor capacity must be contained in the capacity of the indoor units.</summary>
    Public Function AHUcontainCheck(ByVal ts As TubingSystem) As Boolean
        Dim outdoor As Double = 0
        Dim indoor As Double = 0
        For Each ou As OutdoorUnit In ts.OutdoorUnits
            outdoor += CDbl(ou.GetCapacity(CoolHeatKeys.冷房))
        Next
        For Each iu As IndoorUnit In ts.IndoorUnits
            indoor += CDbl(iu.GetCapacity(CoolHeatKeys.冷房))
        Next
        Return outdoor <= indoor
    End Function
#End Region

#Region "能力エラー, 室内機の接続点"
    ''' <summary>The indoor unit whose capacity error was last reported, so it is shown once per visit.</summary>
    Private _capacityErrorIndoorUnit As IndoorUnit = Nothing

    ''' <summary>
    ''' When the mouse comes onto an indoor unit with a capacity error, asks the main window to show
    ''' what the error is (ShowCapacityErrorContextMenu). Moving off the unit rearms it.
    ''' </summary>
    Protected Sub SetIsCapacityError(ByVal sender As Object, ByVal e As SdoMouseEventArgs)
        If _activeSystem Is Nothing OrElse _sdoActivePage Is Nothing Then Exit Sub
        Dim shape As SdoShape = _sdoActivePage.Shapes.Search(_sdoActivePage.ScreenDevice.GetWorldPoint(e.Location), Nothing)
        Dim iu As IndoorUnit = If(shape Is Nothing, Nothing, TryCast(shape.Tag, IndoorUnit))
        If iu Is Nothing OrElse Not iu.IsCapacityError Then
            _capacityErrorIndoorUnit = Nothing
        ElseIf iu IsNot _capacityErrorIndoorUnit Then
            _capacityErrorIndoorUnit = iu
            OnShowCapacityErrorContextMenu(sender, New MouseEventArgs(MouseButtons.None, 0, e.Location.X, e.Location.Y, 0), iu)
        End If
    End Sub

    ''' <summary>
    ''' Gives the indoor unit's shape one connect point at its pin, so tubes drawn to the unit snap
    ''' to the point where the connection search finds it.
    ''' </summary>
    Public Sub RefreshIndoorUnitFunctionPoints(ByVal iu As IndoorUnit)
        If iu Is Nothing OrElse iu.Shape Is Nothing Then Exit Sub
        iu.Shape.FunctionPoints.Clear()
        iu.Shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, iu.Shape.Pin.X, iu.Shape.Pin.Y, 0, False, False, "")
    End Sub
#End Region

End Class

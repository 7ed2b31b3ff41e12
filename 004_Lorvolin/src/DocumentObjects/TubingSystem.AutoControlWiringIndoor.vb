' Draws control wiring between indoor-unit shapes, with each leg added as its own two-point
' polyline. AutoControlWiringCreateIu walks the unit shapes and uses each unit's pin and block
' rectangle. It links a unit to its nearest right-hand neighbour on the same row. At a row's right
' end it instead runs the wire down to the next row and across to that row's leftmost unit. The
' neighbour lookups scan the whole list by pin coordinates and return a (0,0) point when nothing
' matches. Every leg goes through ConnectVertices, which uses InitialControlWiring to create a
' control-wire record and its polyline together, each referencing the other.
Imports Belnedex.Utilities
Imports Belnedex.BaseCollections
Imports Talvato.CalculationObjects
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Lorvolin.PpgGlobalModule
Imports Belnedex.CadRuntime
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
Partial Public Class [TubingSystem]
    Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

#Region "建屋自動操作配線"

    ''' <summary>
    ''' Y grows upward in this drawing, so block Top is the larger Y and "Top - offset" lies below a
    ''' block's top edge. The offsets are drawing units: 10 horizontally, 20 for the drop under a
    ''' block top, and 10 to pull wire ends in from block edges.
    ''' </summary>
    Private Sub AutoControlWiringCreateIu(iuRectList As List(Of SdoShape), _iuRangeRect As SdoRectangle, leftTopIuShape As SdoShape, rightBottomIuShape As SdoShape, _ouRangeRect As SdoRectangle, endOuShape As SdoShape, ouLocation As UnitLocation)

        Dim ouOffsetX As Double = 10
        Dim ouOffsetY As Double = 10
        Dim iuOffsetY As Double = 20

        Dim settingLength As Integer = 10

        '室内機→室内機
        For Each iuRect In iuRectList
            Dim iuRangeRectTemp As SdoRectangle = PpgGlobalModule.GetBlockRect(iuRect.Pin)

            ' An AHU-kit unit that has a neighbour to its left gets a short diagonal lead. It runs
            ' from (Pin.X, Pin.Y - Height/2) to (Pin.X - 10, Pin.Y - 90), meeting the lead its
            ' left neighbour drew in the right-neighbour branch below.
            If PpgGlobalModule.GetObjectType(iuRect.Tag) = PpgGlobalModule.ObjectTypeKeys.室内機 Then
                If DirectCast(iuRect.Tag, IndoorUnit).MasterDivision.AHUkitFlg Then
                    If getUnitLeftRangeRect(iuRectList, iuRect.Pin).X > 0 Then
                        ConnectVertices(New SdoPoint(iuRect.Pin.X, iuRect.Pin.Y - iuRect.Height / 2), New SdoPoint(iuRect.Pin.X - ouOffsetX, iuRect.Pin.Y - 100 + ouOffsetY))
                    End If
                End If
            End If

            ' The unit passed as rightBottomIuShape only gets its vertical drop, so no run leaves
            ' it toward another unit.
            If iuRect.Equals(rightBottomIuShape) Then
                '(左右端のIU)
                ConnectVertices(iuRect.Pin, New SdoPoint(iuRect.Pin.X, iuRangeRectTemp.Top - iuOffsetY))
            Else
                ConnectVertices(iuRect.Pin, New SdoPoint(iuRect.Pin.X, iuRangeRectTemp.Top - iuOffsetY))

                Dim firstStartPoint As New SdoPoint(iuRect.Pin.X, iuRangeRectTemp.Top - iuOffsetY)
                Dim nextUnRightLine As SdoPoint = getUnitRightRangeRect(iuRectList, iuRect.Pin)

                ' A zero X from getUnitRightRangeRect means no unit lies to the right on this row,
                ' so this unit ends the row.
                If nextUnRightLine.X = 0 Then
                    '右にユニットが存在しない
                    Dim offsetXSet As Double = 0
                    ' The row's horizontal run ends 10 units inside the right edge of this unit's
                    ' own block.
                    offsetXSet = PpgGlobalModule.GetBlockRect(iuRect.Pin).Right - settingLength

                    Dim firstEndpoint As New SdoPoint(offsetXSet, iuRangeRectTemp.Top - iuOffsetY)
                    ConnectVertices(firstStartPoint, firstEndpoint)

                    Dim secondStartPoint As New SdoPoint(offsetXSet, 0)

                    Dim getUnitBottomRangePoint As SdoPoint = getUnitBottomRangeRect(iuRectList, iuRect.Pin)
                    ' With no lower row, the turn sits 210 above the overall range's bottom.
                    ' Otherwise it sits 100 above the next lower pin. For example, a lower pin at
                    ' Y=500 puts the turn at Y=600.
                    If getUnitBottomRangePoint.Y = 0 Then
                        '下ユニットが存在しない場合
                        secondStartPoint.Y = _iuRangeRect.Bottom + 200 + ouOffsetY
                    Else
                        secondStartPoint.Y = getUnitBottomRangePoint.Y + 100
                    End If

                    Dim secondEndpoint As New SdoPoint(0, secondStartPoint.Y)

                    Dim secondOffsetPointX As Double = _iuRangeRect.Right - settingLength
                    ' Stepping back down 100 lands on the lower row's pin Y (600 - 100 = 500 in
                    ' the example), so the leftmost-unit search looks on that row.
                    Dim secondOffsetPointY As Double = secondStartPoint.Y - 100

                    Dim nextUnBottomPointX As Double = 0
                    Dim invertFirstLineRightBottomRangeRect As New SdoPoint(secondOffsetPointX, secondOffsetPointY)
                    Dim destUn As SdoPoint = getUnitLeftMostRangeRect(iuRectList, invertFirstLineRightBottomRangeRect)
                    ' If a leftmost unit is found, the run ends 10 inside its block's left edge,
                    ' plus another 10. If none is found, nextUnBottomPointX stays 0 and the run
                    ' ends at X=10.
                    If destUn.X <> 0 OrElse destUn.Y <> 0 Then
                        secondOffsetPointX = destUn.X
                        nextUnBottomPointX = PpgGlobalModule.GetBlockRect(destUn).Left + settingLength
                    End If

                    Dim topOffsetY As Double = 0
                    Dim secondOffsetPointXPenult As Double = ouOffsetY * 2
                    secondEndpoint.X = nextUnBottomPointX + ouOffsetY

                    ' The order of the next calls does not matter, because each call makes an
                    ' independent segment: the horizontal run at the turn height, the vertical
                    ' from the row level down to the turn, and a 20-unit drop at the run's end.
                    If secondStartPoint.X <> secondEndpoint.X Then
                        ConnectVertices(secondStartPoint, secondEndpoint)
                    End If

                    ConnectVertices(New SdoPoint(offsetXSet, iuRangeRectTemp.Top - iuOffsetY), secondStartPoint)
                    ConnectVertices(secondEndpoint, New SdoPoint(secondEndpoint.X, secondEndpoint.Y - iuOffsetY))

                    Dim thirdUnBottomPointX As Double = secondEndpoint.X
                    Dim fourthUnBottomPointX As Double = 0
                    Dim thirdUnBottomPointY As Double = secondEndpoint.Y - secondOffsetPointXPenult
                    Dim lastTopRightOffsetPointX As Double = -300

                    ' Finds the smallest pin X among units whose block top equals the run's end Y.
                    ' The value -300 means "none found yet", so a pin at exactly X=-300 is treated
                    ' as not found.
                    For Each top In iuRectList
                        If PpgGlobalModule.GetBlockRect(top.Pin).Top = secondEndpoint.Y - topOffsetY Then

                            If lastTopRightOffsetPointX = -300 Then
                                lastTopRightOffsetPointX = top.Pin.X
                            ElseIf top.Pin.X < lastTopRightOffsetPointX Then
                                lastTopRightOffsetPointX = top.Pin.X
                            End If
                        End If
                    Next

                    ' A matching unit gets a horizontal leg 20 below the run end, from the run's X
                    ' to that unit's pin X. The leg is skipped when the two X values coincide.
                    If lastTopRightOffsetPointX <> -300 Then
                        fourthUnBottomPointX = lastTopRightOffsetPointX

                        If thirdUnBottomPointX <> fourthUnBottomPointX Then
                            ConnectVertices(New SdoPoint(thirdUnBottomPointX, thirdUnBottomPointY), New SdoPoint(fourthUnBottomPointX, thirdUnBottomPointY))
                        End If
                    End If

                Else
                    ' A unit with a right-hand neighbour is joined to it directly at the row
                    ' level, 20 under its own block top.
                    ConnectVertices(firstStartPoint, New SdoPoint(nextUnRightLine.X, iuRangeRectTemp.Top - iuOffsetY))
                    If PpgGlobalModule.GetObjectType(iuRect.Tag) = PpgGlobalModule.ObjectTypeKeys.室内機 Then
                        ' An AHU-kit unit also gets a diagonal to (Pin.X + 10, Pin.Y - 90) and
                        ' then a horizontal to 10 short of the neighbour's pin X. That horizontal
                        ' stops where the neighbour's own left-side diagonal begins.
                        If DirectCast(iuRect.Tag, IndoorUnit).MasterDivision.AHUkitFlg Then
                            ConnectVertices(New SdoPoint(iuRect.Pin.X, iuRect.Pin.Y - iuRect.Height / 2), New SdoPoint(iuRect.Pin.X + ouOffsetX, iuRect.Pin.Y - 100 + ouOffsetY))
                            ConnectVertices(New SdoPoint(iuRect.Pin.X + ouOffsetX, iuRect.Pin.Y - 100 + ouOffsetY), New SdoPoint(nextUnRightLine.X - ouOffsetX, iuRect.Pin.Y - 100 + ouOffsetY))
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the bounding range of all blocks: Left and Bottom shrink to the minimum, while Top
    ''' and Right grow to the maximum. Because Top and Right are compared against a starting 0, they
    ''' never fall below 0, and an empty list returns the seed rectangle unchanged.
    ''' </summary>
    Private Function getUnitRangeRect(rectList As List(Of SdoShape)) As SdoRectangle
        Dim unitRangeRect As New SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)
        For Each iuRect In rectList
            Dim unitRect As SdoRectangle = PpgGlobalModule.GetBlockRect(iuRect.Pin)

            If unitRect.Left < unitRangeRect.Left Then
                unitRangeRect.Left = unitRect.Left
            End If
            If unitRect.Top > unitRangeRect.Top Then
                unitRangeRect.Top = unitRect.Top
            End If
            If unitRect.Right > unitRangeRect.Right Then
                unitRangeRect.Right = unitRect.Right
            End If
            If unitRect.Bottom < unitRangeRect.Bottom Then
                unitRangeRect.Bottom = unitRect.Bottom
            End If
        Next
        Return unitRangeRect
    End Function

    ''' <summary>
    ''' Picks the shapes at the range's corners by exact coordinate equality. Among blocks whose Top
    ''' equals rangeRect.Top it takes the smallest and largest pin X, and among blocks whose Bottom
    ''' equals rangeRect.Bottom it does the same. Unlike the other outputs, rightTopOuShape is not
    ''' cleared on entry, so a shape passed in stays as the starting candidate.
    ''' </summary>
    Private Sub getUnitRangeRectMostPoint(rectList As List(Of SdoShape), rangeRect As SdoRectangle, ByRef leftTopShape As SdoShape, ByRef leftBottomShape As SdoShape, ByRef rightTopOuShape As SdoShape, ByRef rightBottomShape As SdoShape, ByRef ouShapelineMulti As Boolean)
        leftTopShape = Nothing
        leftBottomShape = Nothing
        rightBottomShape = Nothing
        ouShapelineMulti = False

        Dim minY As Double = 0
        Dim minYFlg As Boolean = False

        For Each iuRect In rectList
            Dim unitRect As SdoRectangle = PpgGlobalModule.GetBlockRect(iuRect.Pin)

            If Not minYFlg Then
                minYFlg = True
                minY = unitRect.Top
            End If

            If unitRect.Top = rangeRect.Top Then
                '上
                If leftTopShape Is Nothing Then
                    leftTopShape = iuRect
                ElseIf iuRect.Pin.X < leftTopShape.Pin.X Then
                    leftTopShape = iuRect
                End If

                If rightTopOuShape Is Nothing Then
                    rightTopOuShape = iuRect
                ElseIf iuRect.Pin.X > rightTopOuShape.Pin.X Then
                    rightTopOuShape = iuRect
                End If
            End If

            If unitRect.Bottom = rangeRect.Bottom Then
                If rightBottomShape Is Nothing Then
                    rightBottomShape = iuRect
                ElseIf iuRect.Pin.X > rightBottomShape.Pin.X Then
                    rightBottomShape = iuRect
                End If

                If leftBottomShape Is Nothing Then
                    leftBottomShape = iuRect
                ElseIf iuRect.Pin.X < leftBottomShape.Pin.X Then
                    leftBottomShape = iuRect
                End If
            End If


            ' ouShapelineMulti becomes True as soon as any block top differs from the first
            ' block's top, meaning the units span more than one row.
            If minY <> unitRect.Top Then
                ouShapelineMulti = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the pin of the nearest unit to the left on the same exact Y, which is the largest X
    ''' still below un.X. (0,0) means none, and a match whose pin X is 0 cannot be told apart from
    ''' no match.
    ''' </summary>
    Private Function getUnitLeftRangeRect(rectList As List(Of SdoShape), un As SdoPoint) As SdoPoint
        Dim unLeftPin As New SdoPoint(0, 0)
        For Each rect In rectList

            If rect.Pin.Y = un.Y Then
                If rect.Pin.X < un.X Then
                    If unLeftPin.X = 0 Then
                        unLeftPin = rect.Pin
                    ElseIf rect.Pin.X > unLeftPin.X Then
                        unLeftPin = rect.Pin
                    End If
                End If
            End If
        Next

        Return unLeftPin
    End Function

    ''' <summary>
    ''' Returns the pin of the farthest unit to the left on the same Y, which is the smallest X
    ''' below un.X. Because of "&lt;=", the later of two equal pins wins.
    ''' </summary>
    Private Function getUnitLeftMostRangeRect(rectList As List(Of SdoShape), un As SdoPoint) As SdoPoint
        Dim unLeftMostPin As New SdoPoint(0, 0)
        For Each rect In rectList

            If rect.Pin.Y = un.Y Then
                If rect.Pin.X < un.X Then
                    If unLeftMostPin.X = 0 Then
                        unLeftMostPin = rect.Pin
                    ElseIf rect.Pin.X <= unLeftMostPin.X Then
                        unLeftMostPin = rect.Pin

                    End If
                End If
            End If
        Next

        Return unLeftMostPin
    End Function


    ''' <summary>
    ''' Returns the pin of the nearest unit to the right on the same Y, which is the smallest X
    ''' above un.X. (0,0) means none.
    ''' </summary>
    Private Function getUnitRightRangeRect(rectList As List(Of SdoShape), un As SdoPoint) As SdoPoint
        Dim unRightRangePin As New SdoPoint(0, 0)
        For Each rect In rectList

            If rect.Pin.Y = un.Y Then
                If rect.Pin.X > un.X Then
                    If unRightRangePin.X = 0 Then
                        unRightRangePin = rect.Pin
                    ElseIf rect.Pin.X < unRightRangePin.X Then
                        unRightRangePin = rect.Pin
                    End If
                End If
            End If
        Next

        Return unRightRangePin
    End Function

    ''' <summary>
    ''' Returns the pin of the farthest unit to the right on the same Y, which is the largest X
    ''' above un.X. Ties go to the later pin.
    ''' </summary>
    Private Function getUnitRightMostRangeRect(rectList As List(Of SdoShape), un As SdoPoint) As SdoPoint
        Dim unRightRangePin As New SdoPoint(0, 0)
        For Each rect In rectList

            If rect.Pin.Y = un.Y Then
                If rect.Pin.X > un.X Then
                    If unRightRangePin.X = 0 Then
                        unRightRangePin = rect.Pin
                    ElseIf rect.Pin.X >= unRightRangePin.X Then
                        unRightRangePin = rect.Pin

                    End If
                End If
            End If
        Next

        Return unRightRangePin
    End Function


    ''' <summary>
    ''' Returns the pin with the greatest Y below un.Y at any X, which is the next row down. The
    ''' "none yet" test reads X, while callers test the returned Y for 0.
    ''' </summary>
    Private Function getUnitBottomRangeRect(rectList As List(Of SdoShape), un As SdoPoint) As SdoPoint
        Dim unBottomRangePin As New SdoPoint(0, 0)
        For Each rect In rectList

            If rect.Pin.Y < un.Y Then
                If unBottomRangePin.X = 0 Then
                    unBottomRangePin = rect.Pin
                ElseIf rect.Pin.Y > unBottomRangePin.Y Then
                    unBottomRangePin = rect.Pin
                End If
            End If
        Next

        Return unBottomRangePin
    End Function


    Private Sub ConnectVertices(startPin As SdoPoint, endPin As SdoPoint)
        ' A zero-length segment is skipped, so no empty control-wire record or shape is created.
        If startPin.Equals(endPin) Then Exit Sub

        Dim shape As SdoPolylineShape = Nothing
        ' InitialControlWiring must run first because it both creates the shape and registers the
        ' wire record. The vertices are added afterwards, and Refresh redraws the shape with them.
        InitialControlWiring(shape)

        shape.Vertexes.Add(startPin)
        shape.Vertexes.Add(endPin)

        shape.Refresh()

    End Sub

    ''' <summary>
    ''' Creates a new entry in _controlWires and a right-angle polyline on the control-wiring layer.
    ''' It links them both ways, through the shape's Tag and the wire's Shape, so either one can be
    ''' reached from the other. The shape is then initialised in the 操作配線 input mode.
    ''' </summary>
    Private Sub InitialControlWiring(ByRef shape As SdoPolylineShape)
        Dim controlWire = _controlWires.Add()
        shape = _sdoPage.Shapes.AddRightAnglePolylineShape(ReservedLayerKeys.ControlWiring)

        shape.Tag = controlWire 'controlWireをセット
        controlWire.Shape = shape

        '初期化
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, InputModeTypes.操作配線, 0)
    End Sub


#End Region

End Class
End Namespace

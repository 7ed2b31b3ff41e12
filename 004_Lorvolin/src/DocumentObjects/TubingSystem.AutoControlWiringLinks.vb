' Builds control-wiring runs as chains of mostly horizontal and vertical segments, each added by a
' ConnectVertices call between two computed points. AutoControlWiringCreateOu_O2 walks every OU
' shape in the list and either joins it to a neighbour or wraps the run to the next row.
' AutoControlWiringCreateOuIuLink carries the run from endOuShape over to leftTopIuShape, and
' AutoControlWiringCreateItsuLink adds the run that reaches rightTopIuShape. The methods share no
' fields and meet only through coordinates, so their local offsets (10 and 20) and lane positions
' such as a range's Left plus unitKeepDistance must stay identical in all three. Neighbour lookups
' return points, and a zero coordinate is read as none found.
Imports Belnedex.DrawingObjects
Imports PPGDS.Kernel.ClsLayoutFileController

Namespace DocumentObjects
Partial Public Class TubingSystem
    Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

#Region "自動結線用メソッド"

    ''' <summary>
    ''' For each OU shape, a lead is drawn from the shape's edge at Pin.Y - Height/2 to a row lane
    ''' offsetY past its block bottom, and then one of three paths is taken. With no right neighbour
    ''' (and not rightBottomOuShape) the run wraps to the next row. With no left neighbour the row
    ''' holding endOuShape is finished according to ouLocation and linkLocation. Otherwise the lead
    ''' runs to the left neighbour. lineMulti moves several lanes by a further offsetY.
    ''' </summary>
    Private Sub AutoControlWiringCreateOu_O2(ouRectList As List(Of SdoShape), _ouRangeRect As SdoRectangle, endOuShape As SdoShape, rightBottomOuShape As SdoShape, _iuRangeRect As SdoRectangle, leftTopIuShape As SdoShape, ouLocation As UnitLocation, lineMulti As Boolean, Optional linkLocation As UnitLocation = UnitLocation.None)

        Dim offsetX = 10.0
        Dim offsetY = 10.0
        Dim diameterO2 = 20.0
        Dim unitKeepDistance = 10

        For Each ouShp In ouRectList

            ' _ouRect is the block rectangle around this shape's pin; its Bottom plus offsetY is
            ' the row lane most branches below use.
            Dim _ouRect = GetBlockRect(ouShp.Pin)

            Dim point1 As SdoPoint
            Dim point2 As SdoPoint
            point1 = New SdoPoint(ouShp.Pin.X, ouShp.Pin.Y - ouShp.Height / 2)
            point2 = New SdoPoint(ouShp.Pin.X, _ouRect.Bottom + offsetY)
            ConnectVertices(point1, point2)

            Dim ouBottomPin As New SdoPoint(ouShp.Pin.X, _ouRect.Bottom + offsetY)
            ' Both lookups return a point, and X = 0 is read as no neighbour on that side.
            Dim ouLeftRangeRect = getUnitLeftRangeRect(ouRectList, ouShp.Pin)
            Dim ouRightRangeRect = getUnitRightRangeRect(ouRectList, ouShp.Pin)

            ' Row end: nothing to the right and not the last OU, so the run must wrap to the next
            ' row.
            If ouRightRangeRect.X = 0 AndAlso Not ouShp.Equals(rightBottomOuShape) Then

                ' Despite its name, y1 holds an X coordinate, the vertical lane toward the next
                ' row; it defaults to unitKeepDistance inside the block's left edge and is
                ' replaced by the left neighbour's X when there is one.
                Dim y1 As Double = _ouRect.Left + unitKeepDistance
                If ouLeftRangeRect.X <> 0 Then
                    y1 = ouLeftRangeRect.X
                Else
                    If lineMulti Then
                        y1 = y1 + offsetY
                    End If
                End If

                point1 = New SdoPoint(y1, _ouRect.Bottom + offsetY)
                ConnectVertices(ouBottomPin, point1)

                ' The lane is then recomputed. With lineMulti it sits unitKeepDistance + offsetY
                ' inside the row's left-most shape, or inside this shape if the lookup gives
                ' (0,0). Otherwise it sits at the lesser left edge of endOuShape and
                ' leftTopIuShape plus unitKeepDistance; for example, lefts of 300 and 120 give
                ' 130.
                If lineMulti Then
                    Dim ouLeftPin = getUnitLeftMostRangeRect(ouRectList, ouShp.Pin)
                    If ouLeftPin.X = 0 AndAlso ouLeftPin.Y = 0 Then
                        ouLeftPin = ouShp.Pin
                    End If
                    y1 = GetBlockRect(ouLeftPin).Left + unitKeepDistance
                    y1 = y1 + offsetY
                Else
                    If GetBlockRect(endOuShape.Pin).Left > GetBlockRect(leftTopIuShape.Pin).Left Then
                        y1 = GetBlockRect(leftTopIuShape.Pin).Left + unitKeepDistance
                    Else
                        y1 = GetBlockRect(endOuShape.Pin).Left + unitKeepDistance
                    End If
                End If

                point1 = New SdoPoint(y1, 0)
                ' ouBottomPin2 is the shape below in the next row and sets the crossing level: Y =
                ' 500 gives point1.Y = 500 + 100 - 20 = 580, while Y = 0 (none) gives the OU range
                ' bottom minus 210.
                Dim ouBottomPin2 As SdoPoint = getUnitBottomRangeRect(ouRectList, ouShp.Pin)

                If ouBottomPin2.Y = 0 Then
                    point1.Y = _ouRangeRect.Bottom - 200 - offsetX
                Else
                    point1.Y = ouBottomPin2.Y + 100 - diameterO2
                End If

                point2 = New SdoPoint(0, point1.Y)
                Dim rangeX As Double = _ouRangeRect.Left + unitKeepDistance
                ' pointY undoes the 100 - diameterO2 step (580 - 100 + 20 = 500), so the
                ' right-most lookup searches the row of the shape below.
                Dim pointY As Double = point1.Y - 100 + diameterO2
                Dim targetRangeX As Double = 0
                Dim pointFrom As New SdoPoint(rangeX, pointY)
                Dim rightRangePin = getUnitRightMostRangeRect(ouRectList, pointFrom)
                ' A (0,0) result leaves targetRangeX at 0. Otherwise the crossing ends
                ' unitKeepDistance inside the right-most block's right edge, and point2.X then
                ' takes off a further offsetY.
                If rightRangePin.X <> 0 OrElse rightRangePin.Y <> 0 Then
                    rangeX = rightRangePin.X
                    targetRangeX = GetBlockRect(rightRangePin).Right - unitKeepDistance
                End If
                point2.X = targetRangeX - offsetY

                ' Skips a zero-length crossing when the lane and the target X coincide.
                If point1.X <> point2.X Then
                    ConnectVertices(point1, point2)
                End If

                ' Joins the row lane at y1 to the crossing level.
                ConnectVertices(New SdoPoint(y1, _ouRect.Bottom + offsetY), point1)

                ' From the crossing's far end, a vertical runs to the next row's lane at
                ' ouBottomPin2.Y - 100 + offsetY, which is 410 in the example.
                point1 = New SdoPoint(point2.X, ouBottomPin2.Y - 100 + offsetY)
                ConnectVertices(point2, point1)
                Dim pointX1 As Double = point2.X
                Dim pointX2 As Double = 0
                Dim pointY1 As Double = ouBottomPin2.Y - 100 + offsetY
                ' pointY2 also holds an X coordinate, with -300 marking none. The loop keeps the
                ' largest Pin.X among shapes whose block top equals point2.Y + diameterO2, which
                ' is 600 in the example: the row the crossing leads to.
                Dim pointY2 As Double = -300
                For Each ouShape In ouRectList
                    Dim posY = GetBlockRect(ouShape.Pin).Top
                    If posY = point2.Y + diameterO2 Then
                        If pointY2 = -300 Then
                            pointY2 = ouShape.Pin.X
                        Else
                            If ouShape.Pin.X > pointY2 Then
                                pointY2 = ouShape.Pin.X
                            End If
                        End If
                    End If
                Next

                If pointY2 <> -300 Then
                    pointX2 = pointY2
                    If pointX1 <> pointX2 Then
                        ' The lane overshoots that pin X by diameterO2 and then enters the shape
                        ' GetShape finds at ouBottomPin2, at its Pin.Y - Height/2 edge, or else
                        ' ends on ouBottomPin2 itself.
                        ConnectVertices(New SdoPoint(pointX1, pointY1), New SdoPoint(pointX2 + diameterO2, pointY1))
                        Dim nextUnit = GetShape(ouRectList, ouBottomPin2)
                        If nextUnit IsNot Nothing Then
                            ConnectVertices(New SdoPoint(pointX2 + diameterO2, pointY1), New SdoPoint(nextUnit.Pin.X, nextUnit.Pin.Y - nextUnit.Height / 2))
                        Else
                            ConnectVertices(New SdoPoint(pointX2 + diameterO2, pointY1), New SdoPoint(ouBottomPin2.X, ouBottomPin2.Y))
                        End If
                    End If
                End If

            ElseIf ouLeftRangeRect.X = 0 Then

                ' No left neighbour, so the shape either has a right neighbour or is
                ' rightBottomOuShape. Each test pairs sharing endOuShape's row (equal Pin.Y) with
                ' ouLocation and linkLocation, and the first match wins, so the order of the
                ' ElseIfs matters.
                If ouShp.Pin.Y = endOuShape.Pin.Y AndAlso ouLocation = UnitLocation.Bottom Then
                    ' The initial x2 is always overwritten. The lead ends at the lesser of the two
                    ' range lefts plus unitKeepDistance; for example, OU left 50 and IU left 80
                    ' give 60.
                    Dim x2 As Double = _ouRangeRect.Left + unitKeepDistance
                    If _ouRangeRect.Left < _iuRangeRect.Left Then
                        x2 = _ouRangeRect.Left + unitKeepDistance
                    Else
                        x2 = _iuRangeRect.Left + unitKeepDistance
                    End If
                    ConnectVertices(New SdoPoint(endOuShape.Pin.X, GetBlockRect(endOuShape.Pin).Bottom + offsetY), New SdoPoint(x2, GetBlockRect(endOuShape.Pin).Bottom + offsetY))
                ElseIf ouShp.Pin.Y = endOuShape.Pin.Y AndAlso ouLocation = UnitLocation.Left AndAlso linkLocation = UnitLocation.None Then
                    ' With lineMulti the lead runs along _ouRect.Bottom itself, with no offsetY.
                    ' Otherwise it starts from the row's right-most shape, or from this shape when
                    ' the lookup gives (0,0), on the Bottom + offsetY lane.
                    If lineMulti Then
                        ConnectVertices(New SdoPoint(ouShp.Pin.X, _ouRect.Bottom), New SdoPoint(GetBlockRect(leftTopIuShape.Pin).Left + unitKeepDistance, _ouRect.Bottom))
                    Else
                        Dim ouRightPin = getUnitRightMostRangeRect(ouRectList, ouShp.Pin)
                        If ouRightPin.X = 0 AndAlso ouRightPin.Y = 0 Then
                            ouRightPin = ouShp.Pin
                        End If
                        ConnectVertices(New SdoPoint(ouRightPin.X, _ouRect.Bottom + offsetY), New SdoPoint(GetBlockRect(leftTopIuShape.Pin).Left + unitKeepDistance, _ouRect.Bottom + offsetY))
                    End If
                ElseIf ouShp.Pin.Y = endOuShape.Pin.Y AndAlso ouLocation = UnitLocation.Right AndAlso linkLocation = UnitLocation.None Then

                    ' offsetLast shortens the final vertical by offsetY only when the IU range and
                    ' endOuShape share a bottom, matching the iuTopPin.Y -= offsetY step in
                    ' AutoControlWiringCreateOuIuLink.
                    Dim offsetLast As Double = 0
                    If ouShp.Equals(endOuShape) Then
                        ' For endOuShape itself the run forms a small loop: out to a lane
                        ' unitKeepDistance + offsetY inside its left edge, over to _ouRect.Bottom,
                        ' and back to the pin X.
                        ConnectVertices(ouBottomPin, New SdoPoint(GetBlockRect(ouShp.Pin).Left + unitKeepDistance + offsetY, _ouRect.Bottom + offsetY))
                        ConnectVertices(New SdoPoint(GetBlockRect(ouShp.Pin).Left + unitKeepDistance + offsetY, _ouRect.Bottom + offsetY), New SdoPoint(GetBlockRect(ouShp.Pin).Left + unitKeepDistance + offsetY, _ouRect.Bottom))
                        ' ouLeftRangeRect is reused here only to hold the target X. It becomes the
                        ' IU range right minus unitKeepDistance when the block's left plus offsetY
                        ' lies left of that right edge.
                        ouLeftRangeRect.X = GetBlockRect(ouShp.Pin).Left + unitKeepDistance + offsetY
                        If GetBlockRect(ouShp.Pin).Left + offsetY < _iuRangeRect.Right Then
                            ouLeftRangeRect.X = _iuRangeRect.Right - unitKeepDistance
                        End If
                        If ouLeftRangeRect.X <> GetBlockRect(ouShp.Pin).Left + offsetY Then
                            ConnectVertices(New SdoPoint(GetBlockRect(ouShp.Pin).Left + unitKeepDistance + offsetY, _ouRect.Bottom), New SdoPoint(ouShp.Pin.X, _ouRect.Bottom))
                            ' The offsetY - offsetY terms cancel, so this horizontal runs along
                            ' _ouRect.Bottom.
                            ConnectVertices(New SdoPoint(ouShp.Pin.X, _ouRect.Bottom + offsetY - offsetY), New SdoPoint(ouLeftRangeRect.X, _ouRect.Bottom + offsetY - offsetY))
                        End If
                        If _iuRangeRect.Bottom = GetBlockRect(endOuShape.Pin).Bottom Then
                            offsetLast = offsetY
                        End If
                        ' A vertical runs to the IU range bottom (less offsetLast), then a
                        ' horizontal runs across to the IU range left plus unitKeepDistance.
                        ConnectVertices(New SdoPoint(ouLeftRangeRect.X, _ouRect.Bottom + offsetY - offsetY), New SdoPoint(ouLeftRangeRect.X, _iuRangeRect.Bottom - offsetLast))
                        ConnectVertices(New SdoPoint(ouLeftRangeRect.X, _iuRangeRect.Bottom - offsetLast), New SdoPoint(_iuRangeRect.Left + unitKeepDistance, _iuRangeRect.Bottom - offsetLast))
                    Else
                        ConnectVertices(New SdoPoint(ouShp.Pin.X, _ouRect.Bottom + offsetY), New SdoPoint(ouRightRangeRect.X, _ouRect.Bottom + offsetY))
                    End If
                ElseIf ouShp.Pin.Y = endOuShape.Pin.Y AndAlso ouLocation = UnitLocation.Left AndAlso linkLocation = UnitLocation.Top Then

                    ' This is the same loop around endOuShape as in the Right case. The run then
                    ' ends at the right neighbour block's right minus unitKeepDistance when that
                    ' lies past the IU range left, or else at the IU range left plus
                    ' unitKeepDistance.
                    If ouShp.Equals(endOuShape) Then
                        ConnectVertices(ouBottomPin, New SdoPoint(GetBlockRect(ouShp.Pin).Left + unitKeepDistance + offsetY, _ouRect.Bottom + offsetY))
                        ConnectVertices(New SdoPoint(GetBlockRect(ouShp.Pin).Left + unitKeepDistance + offsetY, _ouRect.Bottom + offsetY), New SdoPoint(GetBlockRect(ouShp.Pin).Left + unitKeepDistance + offsetY, _ouRect.Bottom))
                        ConnectVertices(New SdoPoint(GetBlockRect(ouShp.Pin).Left + unitKeepDistance + offsetY, _ouRect.Bottom), New SdoPoint(ouShp.Pin.X, _ouRect.Bottom))
                        If GetBlockRect(ouRightRangeRect).Right > _iuRangeRect.Left Then
                            ouLeftRangeRect.X = GetBlockRect(ouRightRangeRect).Right - unitKeepDistance
                        Else
                            ouLeftRangeRect.X = _iuRangeRect.Left + unitKeepDistance
                        End If
                        ConnectVertices(New SdoPoint(ouShp.Pin.X, _ouRect.Bottom + offsetY - offsetY), New SdoPoint(ouLeftRangeRect.X, _ouRect.Bottom + offsetY - offsetY))
                    Else
                        ConnectVertices(New SdoPoint(ouShp.Pin.X, _ouRect.Bottom + offsetY), New SdoPoint(ouRightRangeRect.X, _ouRect.Bottom + offsetY))
                    End If
                ElseIf ouShp.Pin.Y = endOuShape.Pin.Y AndAlso ouLocation = UnitLocation.Right AndAlso linkLocation <> UnitLocation.None Then
                    ' endOuShape stops at (its block left + unitKeepDistance, _ouRect.Bottom +
                    ' offsetY), the exact point where AutoControlWiringCreateOuIuLink begins for
                    ' linkLocation Bottom.
                    If ouShp.Equals(endOuShape) Then
                        ConnectVertices(ouBottomPin, New SdoPoint(GetBlockRect(ouShp.Pin).Left + unitKeepDistance, _ouRect.Bottom + offsetY))
                    Else
                        ConnectVertices(New SdoPoint(ouShp.Pin.X, _ouRect.Bottom + offsetY), New SdoPoint(ouRightRangeRect.X, _ouRect.Bottom + offsetY))
                    End If
                Else
                    ' Fallback: the lead runs to an X lane chosen per case. With lineMulti, shapes
                    ' off endOuShape's row use their own left plus unitKeepDistance + offsetY.
                    If lineMulti AndAlso ouShp.Pin.Y = endOuShape.Pin.Y Then
                        If GetBlockRect(ouShp.Pin).Left > GetBlockRect(leftTopIuShape.Pin).Left Then
                            ouLeftRangeRect.X = GetBlockRect(leftTopIuShape.Pin).Left + unitKeepDistance
                        Else
                            ouLeftRangeRect.X = GetBlockRect(ouShp.Pin).Left + unitKeepDistance
                        End If
                    ElseIf lineMulti AndAlso ouShp.Pin.Y <> endOuShape.Pin.Y Then
                        ouLeftRangeRect.X = GetBlockRect(ouShp.Pin).Left + unitKeepDistance
                        ouLeftRangeRect.X += offsetY
                    Else
                        If GetBlockRect(endOuShape.Pin).Left > GetBlockRect(leftTopIuShape.Pin).Left Then
                            ouLeftRangeRect.X = GetBlockRect(leftTopIuShape.Pin).Left + unitKeepDistance
                        Else
                            ouLeftRangeRect.X = GetBlockRect(endOuShape.Pin).Left + unitKeepDistance
                        End If
                        If lineMulti Then
                            ouLeftRangeRect.X += offsetY
                        End If
                    End If
                    ConnectVertices(ouBottomPin, New SdoPoint(ouLeftRangeRect.X, _ouRect.Bottom + offsetY))
                End If
            Else
                ' A left neighbour exists. For endOuShape with ouLocation Right and no link
                ' location, the run goes out to the larger range right minus unitKeepDistance,
                ' along that lane to the IU range bottom, and across to the IU lane; for example,
                ' rights of 900 and 850 give X 890.
                If ouLocation = UnitLocation.Right AndAlso ouShp.Equals(endOuShape) AndAlso linkLocation = UnitLocation.None Then
                    If _ouRangeRect.Right > _iuRangeRect.Right Then
                        ouLeftRangeRect.X = _ouRangeRect.Right - unitKeepDistance
                    Else
                        ouLeftRangeRect.X = _iuRangeRect.Right - unitKeepDistance
                    End If
                    ConnectVertices(New SdoPoint(ouShp.Pin.X, _ouRect.Bottom + offsetY), New SdoPoint(ouLeftRangeRect.X, _ouRect.Bottom + offsetY))
                    ConnectVertices(New SdoPoint(ouLeftRangeRect.X, _ouRect.Bottom + offsetY), New SdoPoint(ouLeftRangeRect.X, _iuRangeRect.Bottom))
                    ConnectVertices(New SdoPoint(ouLeftRangeRect.X, _iuRangeRect.Bottom), New SdoPoint(_iuRangeRect.Left + unitKeepDistance, _iuRangeRect.Bottom))
                ElseIf ouLocation = UnitLocation.Right AndAlso ouShp.Equals(endOuShape) AndAlso linkLocation <> UnitLocation.None Then
                    ' With a link location the run only reaches the lane. It uses the OU range
                    ' right minus unitKeepDistance if that lies past the IU range left, or else
                    ' the IU left plus unitKeepDistance.
                    If _ouRangeRect.Right > _iuRangeRect.Left Then
                        ouLeftRangeRect.X = _ouRangeRect.Right - unitKeepDistance
                    Else
                        ouLeftRangeRect.X = _iuRangeRect.Left + unitKeepDistance
                    End If
                    ConnectVertices(New SdoPoint(ouShp.Pin.X, _ouRect.Bottom + offsetY), New SdoPoint(ouLeftRangeRect.X, _ouRect.Bottom + offsetY))
                ElseIf ouLocation = UnitLocation.Left AndAlso linkLocation <> UnitLocation.None AndAlso ouShp.Equals(endOuShape) Then
                    ConnectVertices(New SdoPoint(ouShp.Pin.X, _ouRect.Bottom + offsetY), New SdoPoint(_iuRangeRect.Left + unitKeepDistance, _ouRect.Bottom + offsetY))
                Else
                    ' Ordinary case: the lead overshoots the left neighbour's X by diameterO2 and
                    ' enters that shape at its Pin.Y - Height/2 edge. If GetShape finds no shape,
                    ' it ends on the neighbour point.
                    ConnectVertices(ouBottomPin, New SdoPoint(ouLeftRangeRect.X + diameterO2, _ouRect.Bottom + offsetY))
                    Dim _nextShape = GetShape(ouRectList, ouLeftRangeRect)
                    If _nextShape IsNot Nothing Then
                        ConnectVertices(New SdoPoint(ouLeftRangeRect.X + diameterO2, _ouRect.Bottom + offsetY), New SdoPoint(_nextShape.Pin.X, _nextShape.Pin.Y - _nextShape.Height / 2))
                    Else
                        ConnectVertices(New SdoPoint(ouLeftRangeRect.X + diameterO2, _ouRect.Bottom + offsetY), New SdoPoint(ouLeftRangeRect.X, ouLeftRangeRect.Y))
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Carries the run from endOuShape to leftTopIuShape and ends on a horizontal that reaches the
    ''' IU pin X. The starting level in each branch matches where AutoControlWiringCreateOu_O2 left
    ''' the run for the same ouLocation and linkLocation.
    ''' </summary>
    Private Sub AutoControlWiringCreateOuIuLink(_ouRangeRect As SdoRectangle, _iuRangeRect As SdoRectangle, endOuShape As SdoShape, leftTopIuShape As SdoShape, ouLocation As UnitLocation, lineMulti As Boolean, Optional linkLocation As UnitLocation = UnitLocation.None)

        Dim offsetX = 10.0
        Dim offsetY = 10.0
        Dim diameterO2 = 20.0
        Dim unitKeepDistance = 10
        ' Only the Y of iuTopPin is used: the level where the lane starts.
        Dim iuTopPin As New SdoPoint
        If ouLocation = UnitLocation.Right AndAlso linkLocation = UnitLocation.Bottom Then

            Dim _ouRect = GetBlockRect(endOuShape.Pin)
            ' A short step of offsetY toward smaller X, starting from endOuShape's left lane.
            ConnectVertices(New SdoPoint(_ouRect.Left + unitKeepDistance, _ouRect.Bottom + offsetY), New SdoPoint(_ouRect.Left + unitKeepDistance - offsetY, _ouRect.Bottom + offsetY))
            Dim targetY = 0.0
            ' targetY is the larger of the two range bottoms; for example, 400 and 520 give 520.
            ' The vertical is skipped when the run already sits at that level.
            If _ouRangeRect.Bottom < _iuRangeRect.Bottom Then
                targetY = _iuRangeRect.Bottom
            Else
                targetY = _ouRangeRect.Bottom
            End If

            If _ouRect.Bottom + offsetY <> targetY Then
                ConnectVertices(New SdoPoint(_ouRect.Left + unitKeepDistance - offsetY, _ouRect.Bottom + offsetY), New SdoPoint(_ouRect.Left + unitKeepDistance - offsetY, targetY))
            End If

            ' The run goes across to the IU lane, along it to diameterO2 short of leftTopIuShape's
            ' block top, and then to the pin X.
            ConnectVertices(New SdoPoint(_ouRect.Left + unitKeepDistance - offsetY, targetY), New SdoPoint(_iuRangeRect.Left + unitKeepDistance, targetY))
            ConnectVertices(New SdoPoint(_iuRangeRect.Left + unitKeepDistance, targetY), New SdoPoint(_iuRangeRect.Left + unitKeepDistance, GetBlockRect(leftTopIuShape.Pin).Top - diameterO2))
            ConnectVertices(New SdoPoint(_iuRangeRect.Left + unitKeepDistance, GetBlockRect(leftTopIuShape.Pin).Top - diameterO2), New SdoPoint(leftTopIuShape.Pin.X, GetBlockRect(leftTopIuShape.Pin).Top - diameterO2))

        ElseIf ouLocation = UnitLocation.Right AndAlso linkLocation = UnitLocation.Left Then
            ' A single lane at the IU range left plus unitKeepDistance joins endOuShape's row lane
            ' to the IU level.
            ConnectVertices(New SdoPoint(_iuRangeRect.Left + unitKeepDistance, GetBlockRect(endOuShape.Pin).Bottom + offsetY), New SdoPoint(_iuRangeRect.Left + unitKeepDistance, GetBlockRect(leftTopIuShape.Pin).Top - diameterO2))
            ConnectVertices(New SdoPoint(_iuRangeRect.Left + unitKeepDistance, GetBlockRect(leftTopIuShape.Pin).Top - diameterO2), New SdoPoint(leftTopIuShape.Pin.X, GetBlockRect(leftTopIuShape.Pin).Top - diameterO2))
        ElseIf ouLocation = UnitLocation.Left Then
            ' The lane level is the end block's bottom, plus offsetX only when lineMulti is off
            ' and linkLocation is not Top.
            iuTopPin = endOuShape.Pin
            If Not lineMulti Then
                If linkLocation = UnitLocation.Top Then
                    iuTopPin.Y = GetBlockRect(endOuShape.Pin).Bottom
                Else
                    iuTopPin.Y = GetBlockRect(endOuShape.Pin).Bottom + offsetX
                End If
            Else
                iuTopPin.Y = GetBlockRect(endOuShape.Pin).Bottom
            End If
            Dim point1 As New SdoPoint(0, iuTopPin.Y)
            ' point1.X stays 0 unless endOuShape's Pin.Y is at least leftTopIuShape's. In that
            ' case it is the IU left lane when the end block's right edge is smaller, or else the
            ' end block's right minus unitKeepDistance.
            If endOuShape.Pin.Y >= leftTopIuShape.Pin.Y Then
                If GetBlockRect(endOuShape.Pin).Right < GetBlockRect(leftTopIuShape.Pin).Right Then
                    point1.X = GetBlockRect(leftTopIuShape.Pin).Left + unitKeepDistance
                Else
                    point1.X = GetBlockRect(endOuShape.Pin).Right - unitKeepDistance
                End If
            End If
            ' In this branch the target level comes from endOuShape's block top, not
            ' leftTopIuShape's.
            Dim point2 As New SdoPoint(point1.X, GetBlockRect(endOuShape.Pin).Top - diameterO2)
            ConnectVertices(point1, point2)
            ConnectVertices(point2, New SdoPoint(leftTopIuShape.Pin.X, point2.Y))
        Else
            ' For Right (with linkLocation neither Bottom nor Left) the level is the IU range
            ' bottom, reduced by offsetY when it equals the end block's bottom. For any other
            ' ouLocation it is the end block's bottom plus offsetX.
            iuTopPin = endOuShape.Pin
            If ouLocation = UnitLocation.Right Then
                iuTopPin.Y = _iuRangeRect.Bottom
                If _iuRangeRect.Bottom = GetBlockRect(endOuShape.Pin).Bottom Then
                    iuTopPin.Y -= offsetY
                End If
            Else
                iuTopPin.Y = GetBlockRect(endOuShape.Pin).Bottom + offsetX
            End If
            Dim point1 As New SdoPoint(0, iuTopPin.Y)
            ' If endOuShape's Pin.Y is at least leftTopIuShape's, the lane X is the lesser block
            ' left plus unitKeepDistance. Otherwise it is the lesser range left plus
            ' unitKeepDistance.
            If endOuShape.Pin.Y >= leftTopIuShape.Pin.Y Then
                If GetBlockRect(endOuShape.Pin).Left > GetBlockRect(leftTopIuShape.Pin).Left Then
                    point1.X = GetBlockRect(leftTopIuShape.Pin).Left + unitKeepDistance
                Else
                    point1.X = GetBlockRect(endOuShape.Pin).Left + unitKeepDistance
                End If
            Else
                If _ouRangeRect.Left < _iuRangeRect.Left Then
                    point1.X = _ouRangeRect.Left + unitKeepDistance
                Else
                    point1.X = _iuRangeRect.Left + unitKeepDistance
                End If
            End If
            If lineMulti Then
                ' With lineMulti and ouLocation Bottom, when the IU range lies wholly left of the
                ' end block, the lane moves a further offsetY, like the lineMulti shifts in
                ' AutoControlWiringCreateOu_O2.
                If ouLocation = UnitLocation.Bottom AndAlso _iuRangeRect.Right < GetBlockRect(endOuShape.Pin).Left Then
                    point1.X += offsetY
                End If
            End If
            Dim point2 As New SdoPoint(point1.X, GetBlockRect(leftTopIuShape.Pin).Top - diameterO2)
            ConnectVertices(point1, point2)
            ConnectVertices(point2, New SdoPoint(leftTopIuShape.Pin.X, point2.Y))
        End If
    End Sub

    ''' <summary>
    ''' Adds the run to rightTopIuShape. Right and Bottom each follow a fixed path, and Left with an
    ''' o2Location only closes the last stretch to leftTopIuShape. Every other combination repeats
    ''' the row-wrap routing of AutoControlWiringCreateOu_O2, starting from endOuShape.
    ''' </summary>
    Private Sub AutoControlWiringCreateItsuLink(ouRectList As List(Of SdoShape), _ouRangeRect As SdoRectangle, endOuShape As SdoShape, ouShape As SdoShape, rightBottomOuShape As SdoShape, _iuRangeRect As SdoRectangle, leftTopIuShape As SdoShape, rightTopIuShape As SdoShape, ouLocation As UnitLocation, o2Location As UnitLocation)

        Dim offsetX = 10.0
        Dim offsetY = 10.0
        Dim diameterO2 = 20.0
        Dim unitKeepDistance = 10

        If ouLocation = UnitLocation.Right Then
            Dim rect = GetBlockRect(endOuShape.Pin)
            Dim iuRect = GetBlockRect(rightTopIuShape.Pin)
            ' A horizontal offsetY past the IU block bottom runs from endOuShape's left lane to
            ' diameterO2 past the IU pin. It then goes into the shape GetShape finds at that pin,
            ' stopping 13 short of its Pin.Y - Height/2 edge, or else back to the IU pin.
            ConnectVertices(New SdoPoint(rect.Left + unitKeepDistance, iuRect.Bottom + offsetY), New SdoPoint(rightTopIuShape.Pin.X + diameterO2, iuRect.Bottom + offsetY))
            Dim rightTopNextUnit = GetShape(ouRectList, rightTopIuShape.Pin)
            If rightTopNextUnit IsNot Nothing Then
                ConnectVertices(New SdoPoint(rightTopIuShape.Pin.X + diameterO2, iuRect.Bottom + offsetY), New SdoPoint(rightTopNextUnit.Pin.X, rightTopNextUnit.Pin.Y - rightTopNextUnit.Height / 2 - 13))
            Else
                ConnectVertices(New SdoPoint(rightTopIuShape.Pin.X + diameterO2, iuRect.Bottom + offsetY), New SdoPoint(rightTopIuShape.Pin.X, rightTopIuShape.Pin.Y))
            End If

            ' The joining vertical is drawn only when the two shapes are in different rows
            ' (unequal Pin.Y).
            If endOuShape.Pin.Y <> rightTopIuShape.Pin.Y Then
                ConnectVertices(New SdoPoint(rect.Left + unitKeepDistance, rect.Bottom + offsetY), New SdoPoint(rect.Left + unitKeepDistance, iuRect.Bottom + offsetY))
            End If
        Else
            If ouLocation = UnitLocation.Bottom Then

                ' The lane is the lesser of the IU range left and the end block left, plus
                ' unitKeepDistance. The path then goes around the IU block through its Bottom -
                ' diameterO2 level and its right edge, ending at its pin X.
                Dim pointX As Double = 0
                Dim ouRect = GetBlockRect(endOuShape.Pin)
                Dim iuRect = GetBlockRect(rightTopIuShape.Pin)
                If _iuRangeRect.Left < ouRect.Left Then
                    pointX = _iuRangeRect.Left + unitKeepDistance
                Else
                    pointX = ouRect.Left + unitKeepDistance
                End If
                ConnectVertices(New SdoPoint(pointX, ouRect.Bottom + offsetY), New SdoPoint(pointX, iuRect.Bottom - diameterO2))
                ConnectVertices(New SdoPoint(pointX, iuRect.Bottom - diameterO2), New SdoPoint(iuRect.Right, iuRect.Bottom - diameterO2))
                ConnectVertices(New SdoPoint(iuRect.Right, iuRect.Bottom - diameterO2), New SdoPoint(iuRect.Right, iuRect.Bottom + offsetY))
                ConnectVertices(New SdoPoint(iuRect.Right, iuRect.Bottom + offsetY), New SdoPoint(rightTopIuShape.Pin.X, iuRect.Bottom + offsetY))
            ElseIf ouLocation = UnitLocation.Left AndAlso o2Location <> UnitLocation.None Then

                ' Only the last horizontal, from leftTopIuShape's left lane to its pin X on the
                ' end block's Bottom + offsetY level, is drawn here.
                Dim ouRect = GetBlockRect(endOuShape.Pin)
                ' With o2Location Top, AutoControlWiringCreateOu left the run at ouRect.Bottom (as
                ' AutoControlWiringCreateOuIuLink starts at Bottom for Top); this riser meets it.
                If o2Location = UnitLocation.Top Then
                    ConnectVertices(New SdoPoint(GetBlockRect(leftTopIuShape.Pin).Left + unitKeepDistance, ouRect.Bottom), New SdoPoint(GetBlockRect(leftTopIuShape.Pin).Left + unitKeepDistance, ouRect.Bottom + offsetY))
                End If
                ConnectVertices(New SdoPoint(GetBlockRect(leftTopIuShape.Pin).Left + unitKeepDistance, ouRect.Bottom + offsetY), New SdoPoint(leftTopIuShape.Pin.X, ouRect.Bottom + offsetY))

            Else
                ' Row-wrap routing: the first value of pointX is overwritten by the lesser block
                ' left plus unitKeepDistance. The crossing level then follows the same 100 / 200
                ' arithmetic as AutoControlWiringCreateOu_O2.
                Dim pointX As Double = 0
                Dim lastOuShape = endOuShape
                Dim ouRect = GetBlockRect(lastOuShape.Pin)
                pointX = endOuShape.Pin.X
                If GetBlockRect(endOuShape.Pin).Left > GetBlockRect(leftTopIuShape.Pin).Left Then
                    pointX = GetBlockRect(leftTopIuShape.Pin).Left + unitKeepDistance
                Else
                    pointX = GetBlockRect(endOuShape.Pin).Left + unitKeepDistance
                End If
                Dim ouBottomPin As New SdoPoint(pointX, 0)
                Dim ouBottomPin2 As SdoPoint = getUnitBottomRangeRect(ouRectList, lastOuShape.Pin)

                If ouBottomPin2.Y = 0 Then
                    ouBottomPin.Y = _ouRangeRect.Bottom - 200 - offsetX
                Else
                    ouBottomPin.Y = ouBottomPin2.Y + 100 - diameterO2
                End If

                Dim point1 As New SdoPoint(0, ouBottomPin.Y)
                Dim rangeX As Double = _ouRangeRect.Left + unitKeepDistance
                Dim pointY As Double = ouBottomPin.Y - 100 + diameterO2
                Dim targetRangeX As Double = 0
                Dim pointFrom As New SdoPoint(rangeX, pointY)
                Dim rightRangePin = getUnitRightMostRangeRect(ouRectList, pointFrom)
                ' Unlike AutoControlWiringCreateOu_O2, the crossing ends at the right-most block's
                ' right edge with no unitKeepDistance taken off. The offsetY shift applies only
                ' for ouLocation Top with o2Location Left, and if nothing is found the X stays 0.
                If rightRangePin.X <> 0 OrElse rightRangePin.Y <> 0 Then
                    rangeX = rightRangePin.X
                    targetRangeX = GetBlockRect(rightRangePin).Right
                End If
                If ouLocation = UnitLocation.Top AndAlso o2Location = UnitLocation.Left Then
                    point1.X = targetRangeX - offsetY
                Else
                    point1.X = targetRangeX
                End If

                If ouBottomPin.X <> point1.X Then
                    ConnectVertices(ouBottomPin, point1)
                End If

                ' The lane joins the end block's row level to the crossing, and the crossing's far
                ' end runs to the next row's lane at ouBottomPin2.Y - 100 + offsetY.
                ConnectVertices(New SdoPoint(pointX, ouRect.Bottom + offsetY), ouBottomPin)
                ConnectVertices(point1, New SdoPoint(point1.X, ouBottomPin2.Y - 100 + offsetY))

                Dim pointX1 As Double = point1.X
                Dim pointX2 As Double = 0
                Dim pointY1 As Double = ouBottomPin2.Y - 100 + offsetY
                Dim pointY2 As Double = -300
                ' This is the same search as in AutoControlWiringCreateOu_O2: the largest Pin.X
                ' among shapes whose block top is diameterO2 past the crossing level, with -300
                ' meaning none.
                For Each ouUnit In ouRectList
                    Dim posY = GetBlockRect(ouUnit.Pin).Top
                    If posY = point1.Y + diameterO2 Then
                        If pointY2 = -300 Then
                            pointY2 = ouUnit.Pin.X
                        Else
                            If ouUnit.Pin.X > pointY2 Then
                                pointY2 = ouUnit.Pin.X
                            End If
                        End If
                    End If
                Next

                If pointY2 <> -300 Then
                    pointX2 = pointY2
                    If pointX1 <> pointX2 Then

                        ' Here the diameterO2 overshoot is drawn only when a shape sits at
                        ' ouBottomPin2, and the final segment keeps pointX2 as its X. Without such
                        ' a shape, the lane simply ends at pointX2.
                        Dim nextUnit = GetShape(ouRectList, ouBottomPin2)
                        If nextUnit IsNot Nothing Then
                            ConnectVertices(New SdoPoint(pointX1, pointY1), New SdoPoint(pointX2 + diameterO2, pointY1))
                            ConnectVertices(New SdoPoint(pointX2 + diameterO2, pointY1), New SdoPoint(pointX2, nextUnit.Pin.Y - nextUnit.Height / 2))
                        Else
                            ConnectVertices(New SdoPoint(pointX1, pointY1), New SdoPoint(pointX2, pointY1))
                        End If
                    End If
                End If
            End If
        End If

    End Sub

#End Region

End Class
End Namespace

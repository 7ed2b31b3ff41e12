' Draws control-wiring polylines that link the shapes in ouRectList to one another and toward the
' _iuRangeRect region, one straight segment per ConnectVertices call. AutoControlWiringCreateOu
' visits each shape and starts a short stub from one of its edges. It then asks the
' getUnit*RangeRect helpers for neighbouring units and picks a route from their results together
' with ouLocation, linkLocation and lineMulti. GetShape turns a point returned by those helpers
' back into the shape whose pin sits exactly there, so a route can end on that shape's edge. Every
' coordinate comes from GetBlockRect, the two range rectangles and the fixed offsets at the top of
' the method.
Option Strict Off
Option Explicit On

Imports Belnedex.CadDrawing

Namespace DocumentObjects

    Partial Public Class TubingSystem
        Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

#Region "データベース記述枠"

        ''' <summary>
        ''' 自動で制御配線を作成する(内外リンク)
        ''' </summary>
        Private Sub AutoControlWiringCreateOu(ByVal ouRectList As List(Of Belnedex.DrawingObjects.SdoShape),
                                              ByVal _ouRangeRect As SdoRectangle,
                                              ByVal endOuShape As Belnedex.DrawingObjects.SdoShape,
                                              ByVal rightBottomOuShape As Belnedex.DrawingObjects.SdoShape, ByVal _iuRangeRect As SdoRectangle, ByVal leftTopIuShape As Belnedex.DrawingObjects.SdoShape,
                                              ByVal ouLocation As UnitLocation, ByVal lineMulti As Boolean, Optional ByVal linkLocation As UnitLocation = UnitLocation.None)
            '配線のスパン
            Dim sapn As Double = 10
            '右下間隔
            Dim rbsapn As Integer = 10
            '折れ曲がりの余白
            Dim dek As Double = 20
            ' The rising segment beside the lowest unit ends at that unit's Y + 100 - dekped,
            ' which is 10 short of the bottom run at Y + 100 - dek.
            Dim dekped As Double = 30

            ' rng is the length of each edge stub and the step added at most bends and in the
            ' snapped-Y formula used throughout.
            Dim rng As Double = 10
            ' Every local is declared inside the loop, so no computed coordinate carries over from
            ' one shape to the next; only the drawn segments accumulate.
            For Each uniLine As Belnedex.DrawingObjects.SdoShape In ouRectList
                Dim brect1 As SdoRectangle = GetBlockRect(uniLine.Pin) '単位図形Ｒｅｃｔ
                Dim bpt1 As Belnedex.DrawingObjects.SdoPoint = Nothing '単位図形開始点
                Dim by As Double = 0 '単位図形開始点の高さ
                Dim rs As Double = 0 '単位図形開始点の幅
                Dim lastpt As Belnedex.DrawingObjects.SdoPoint
                ' The endOuShape stub leaves its edge at Pin.Y - Height/2 and stops at block
                ' Bottom + rng. by and rs are set so that by + rs is the stub's end, the level
                ' used by the later horizontal runs.
                If uniLine.Key = endOuShape.Key Then
                    '起点単位から始まる
                    Me.ConnectVertices(
                        New SdoPoint(uniLine.Pin.X, uniLine.Pin.Y - uniLine.Height / 2),
                        New SdoPoint(uniLine.Pin.X, brect1.Bottom + rng)
                    )
                    bpt1 = New SdoPoint(uniLine.Pin.X, brect1.Bottom + rng)
                    by = brect1.Bottom
                    rs = rng
                    lastpt = uniLine.Pin
                Else
                    ' Every other shape's stub leaves the opposite edge, at Pin.Y + Height/2, and
                    ' extends by rng.
                    Me.ConnectVertices(
                        New SdoPoint(uniLine.Pin.X, uniLine.Pin.Y + uniLine.Height / 2),
                        New SdoPoint(uniLine.Pin.X, uniLine.Pin.Y + uniLine.Height / 2 + rng)
                    )
                    bpt1 = New SdoPoint(uniLine.Pin.X, uniLine.Pin.Y + uniLine.Height / 2 + rng)
                    by = brect1.Top
                    ' Snaps the edge up to a multiple of 10 and adds rng. Example: Pin.Y 100 and
                    ' Height 35 give an edge of 117.5, rounded to 118; 11.8 is ceiled to 12, then
                    ' 120 + 10 gives 130.
                    Dim yy As Integer = Math.Ceiling(Math.Round(uniLine.Pin.Y + (uniLine.Height / 2)) * 0.1) * 10 + rng
                    ' rs = yy - Top, so by + rs equals the snapped yy for these shapes.
                    rs = ((brect1.Top - yy) * -1)
                    lastpt = New SdoPoint(uniLine.Pin.X, uniLine.Pin.Y + uniLine.Height / 2)

                End If
                ' The branches below treat a zero X from either helper as having no neighbour on
                ' that side.
                Dim lstpt As SdoPoint = Me.getUnitLeftRangeRect(ouRectList, uniLine.Pin)
                Dim rspt As SdoPoint = Me.getUnitRightRangeRect(ouRectList, uniLine.Pin)

                ' Taken when no right neighbour is reported and the shape is not
                ' rightBottomOuShape. The wire runs along the row, down past the lowest unit,
                ' across, and then to the right-most unit on that lower row.
                If rspt.X = 0 AndAlso Not uniLine.Equals(rightBottomOuShape) Then
                    Dim brtpt As Double = brect1.Left + rbsapn

                    ' When a left neighbour exists, the route doglegs at its X + dek. It ends on
                    ' the neighbour's top-edge midpoint if a shape sits exactly at that point, or
                    ' at the point itself otherwise.
                    If lstpt.X <> 0 Then
                        brtpt = lstpt.X
                        '単位図形の幅の中間に線を書く
                        Dim lMost As Belnedex.DrawingObjects.SdoShape = GetShape(ouRectList, New SdoPoint(lstpt.X, lstpt.Y))
                        If Not lMost Is Nothing Then
                            Dim yy1 As Integer = Math.Ceiling(Math.Round(lMost.Pin.Y + (lMost.Height / 2)) * 0.1) * 10 + rng
                            Me.ConnectVertices(bpt1, New SdoPoint(brtpt + dek, yy1))
                            Me.ConnectVertices(New SdoPoint(brtpt + dek, yy1), New SdoPoint(lMost.Pin.X, lMost.Pin.Y + (lMost.Height / 2)))
                        Else
                            Me.ConnectVertices(bpt1, New SdoPoint(brtpt + dek, by + rs))
                            Me.ConnectVertices(New SdoPoint(brtpt + dek, by + rs), New SdoPoint(lstpt.X, lstpt.Y))
                        End If
                    Else
                        ' With no left neighbour, a plain horizontal run ends rbsapn inside this
                        ' block's left edge, shifted by a further rng when lineMulti is set.
                        If lineMulti = True Then
                            brtpt = brtpt + rng
                        End If
                        Me.ConnectVertices(bpt1, New SdoPoint(brtpt, by + rs))
                    End If

                    '下方向へ線を書き始める位置
                    If lineMulti = True Then
                        ' A (0,0) result means the helper found nothing, so this shape's own pin
                        ' is used as the reference.
                        Dim upt As SdoPoint = Me.getUnitLeftMostRangeRect(ouRectList, uniLine.Pin)
                        If upt.X = 0 AndAlso upt.Y = 0 Then : upt = uniLine.Pin
                        End If
                        brtpt = GetBlockRect(upt).Left + rbsapn
                        brtpt = brtpt + rng
                    Else
                        ' The descent column sits rbsapn inside the further-left of the endOuShape
                        ' and leftTopIuShape blocks. Example: lefts of 500 and 300 give 310.
                        If GetBlockRect(endOuShape.Pin).Left > GetBlockRect(leftTopIuShape.Pin).Left Then
                            brtpt = GetBlockRect(leftTopIuShape.Pin).Left + rbsapn
                        Else
                            brtpt = GetBlockRect(endOuShape.Pin).Left + rbsapn
                        End If
                    End If
                    '下方向へ線を書き始める
                    Dim bottompt As New SdoPoint(brtpt, 0)

                    '最も下にある単位図形Rect
                    Dim bbpt As SdoPoint = Me.getUnitBottomRangeRect(ouRectList, uniLine.Pin)

                    ' bbpt.Y = 0 means there is no lower unit, so a level derived from the range
                    ' bottom is used. Otherwise, for example, bbpt.Y 400 gives 480.
                    If bbpt.Y = 0 Then
                        bottompt.Y = _ouRangeRect.Bottom - 200 - sapn
                    Else
                        bottompt.Y = bbpt.Y + 100 - dek
                    End If
                    '右方向へ線を書き始める位置
                    Dim bottompt2 As New SdoPoint(0, bottompt.Y)

                    'エンド起点の一番下にある単位図形が一番左にあれば、一番左の単位図形の開始Ｘを終端とする
                    Dim br2 As Double = _ouRangeRect.Left + rbsapn '一番下にある単位図形
                    ' When a lower unit was found, hy works back to bbpt.Y, so the right-most
                    ' search starts at the range's left edge on that unit's row.
                    Dim hy As Double = bottompt.Y - 100 + dek
                    Dim lf As Double = br2
                    Dim lpt As New SdoPoint(br2, hy)
                    Dim lbpt As SdoPoint = Me.getUnitRightMostRangeRect(ouRectList, lpt)
                    ' If a unit is found, the bottom run ends rbsapn inside its block's right edge
                    ' and then steps back a further rng.
                    If lbpt.X <> 0 OrElse lbpt.Y <> 0 Then
                        br2 = lbpt.X
                        lf = GetBlockRect(lbpt).Right - rbsapn
                    End If
                    '右方向の線を書く
                    bottompt2.X = lf - rng
                    ' Skips a zero-length segment when the descent column and the run end share
                    ' the same X.
                    If bottompt.X <> bottompt2.X Then
                        Me.ConnectVertices(bottompt, bottompt2)
                    End If
                    '下方向の線を書く
                    Me.ConnectVertices(New SdoPoint(brtpt, by + rs), bottompt)
                    'もっと下の単位図形から高さを取得
                    Me.ConnectVertices(bottompt2, New SdoPoint(bottompt2.X, bbpt.Y + 100 - dekped))

                    '下方向の線を書く
                    Dim x2 As Double = bottompt2.X
                    Dim x3 As Double = 0
                    Dim y3 As Double = bbpt.Y + 100 - dekped
                    Dim x4 As Double = -300
                    ' Finds the units whose block Top equals bottompt2.Y + dek (bbpt.Y + 100 when
                    ' a lower unit exists) and keeps the largest pin X. The value -300 marks that
                    ' no match has been found yet.
                    For Each s As Belnedex.DrawingObjects.SdoShape In ouRectList
                        If GetBlockRect(s.Pin).Top = bottompt2.Y + dek Then
                            If x4 = -300 Then
                                x4 = s.Pin.X
                            ElseIf s.Pin.X > x4 Then
                                x4 = s.Pin.X
                            End If
                        End If
                    Next
                    If x4 <> -300 Then
                        x3 = x4
                        ' Equal X means the rising segment already lines up with that unit, so
                        ' nothing more is drawn.
                        If x2 = x3 Then
                            '下方向の線を書く
                            'のみ
                        Else
                            ' Uses exact lookup at (x3, bbpt.Y), so a shape is found only if its
                            ' pin Y equals bbpt.Y.
                            Dim rightMost As Belnedex.DrawingObjects.SdoShape = GetShape(ouRectList, New SdoPoint(x3, bbpt.Y))
                            If Not rightMost Is Nothing Then
                                ' y3 uses the same snapping as the stub formula. The path climbs
                                ' to y3, jogs to x3 + rng, and ends on the unit's top-edge
                                ' midpoint.
                                y3 = CInt(Math.Ceiling(Math.Round(rightMost.Pin.Y + (rightMost.Height / 2)) * 0.1) * 10 + rng)
                                Me.ConnectVertices(New SdoPoint(bottompt2.X, bbpt.Y + 100 - dekped), New SdoPoint(x2, y3))
                                Me.ConnectVertices(New SdoPoint(x2, y3), New SdoPoint(x3 + rng, y3))
                                Me.ConnectVertices(New SdoPoint(x3 + rng, y3), New SdoPoint(rightMost.Pin.X, rightMost.Pin.Y + (rightMost.Height / 2)))
                            Else
                                Me.ConnectVertices(New SdoPoint(bottompt2.X, bbpt.Y + 100 - dekped), New SdoPoint(x2, y3))
                                Me.ConnectVertices(New SdoPoint(x2, y3), New SdoPoint(x3 + rng, y3))
                                ' With no shape at that exact point, the path ends at (x3,
                                ' bbpt.Y).
                                Me.ConnectVertices(New SdoPoint(x3 + rng, y3), New SdoPoint(x3, bbpt.Y))
                            End If
                        End If
                    End If

                Else
                    ' Reached when a right neighbour exists or the shape is rightBottomOuShape;
                    ' the first split is on whether a left neighbour exists. Each row-specific
                    ' case requires the same pin Y as endOuShape.
                    If lstpt.X = 0 Then
                        ' Runs at endOuShape block Bottom + rng to rbsapn inside the further-left
                        ' range. Example: ou Left 200 and iu Left 150 give 160.
                        If (uniLine.Pin.Y = endOuShape.Pin.Y) AndAlso (ouLocation = UnitLocation.Bottom) Then
                            Dim lwpt1 As Double = _ouRangeRect.Left + rbsapn
                            If (_ouRangeRect.Left < _iuRangeRect.Left) Then
                                lwpt1 = _ouRangeRect.Left + rbsapn
                            Else
                                lwpt1 = _iuRangeRect.Left + rbsapn
                            End If
                            Me.ConnectVertices(New SdoPoint(endOuShape.Pin.X, GetBlockRect(endOuShape.Pin).Bottom + rng), New SdoPoint(lwpt1, GetBlockRect(endOuShape.Pin).Bottom + rng))
                        ElseIf (uniLine.Pin.Y = endOuShape.Pin.Y) AndAlso (ouLocation = UnitLocation.Left) AndAlso
                               linkLocation = UnitLocation.None Then
                            '外部単位が左側であった場合
                            If lineMulti = True Then
                                ' With lineMulti the run stays at level by. Otherwise it uses by +
                                ' rs starting from the pin X.
                                Me.ConnectVertices(New SdoPoint(lastpt.X, by), New SdoPoint(GetBlockRect(leftTopIuShape.Pin).Left + rbsapn, by))
                            Else
                                Dim rennbann As Belnedex.DrawingObjects.SdoPoint = getUnitRightMostRangeRect(ouRectList, uniLine.Pin)
                                If rennbann.X = 0 AndAlso rennbann.Y = 0 Then : rennbann = uniLine.Pin
                                End If
                                Me.ConnectVertices(New SdoPoint(uniLine.Pin.X, by + rs), New SdoPoint(GetBlockRect(leftTopIuShape.Pin).Left + rbsapn, by + rs))
                            End If
                        ElseIf (uniLine.Pin.Y = endOuShape.Pin.Y) AndAlso (ouLocation = UnitLocation.Right) AndAlso
                               linkLocation = UnitLocation.None Then
                            '外部単位が右側の時
                            Dim rightPList As Double = 0
                            ' For endOuShape, by is the block bottom and rs equals rng, so the
                            ' first two segments step out by rbsapn + rng and back to by.
                            If uniLine.Equals(endOuShape) = True Then

                                Me.ConnectVertices(bpt1, New SdoPoint(GetBlockRect(uniLine.Pin).Left + rbsapn + rs, by + rs))
                                Me.ConnectVertices(New SdoPoint(GetBlockRect(uniLine.Pin).Left + rbsapn + rng, by + rs), New SdoPoint(GetBlockRect(uniLine.Pin).Left + rbsapn + rs, by))

                                ' The end column defaults to block Left + rbsapn + rng. It moves
                                ' to rbsapn inside the iu range's right edge whenever block Left +
                                ' rng lies left of that edge.
                                lstpt.X = GetBlockRect(uniLine.Pin).Left + rbsapn + rng
                                If GetBlockRect(uniLine.Pin).Left + rng < _iuRangeRect.Right Then
                                    lstpt.X = _iuRangeRect.Right - rbsapn
                                End If
                                If lstpt.X <> GetBlockRect(uniLine.Pin).Left + rng Then
                                    Me.ConnectVertices(New SdoPoint(GetBlockRect(uniLine.Pin).Left + rbsapn + rs, by), New SdoPoint(lastpt.X, by))
                                    ' by + rs - rs is simply by, the level of the block edge.
                                    Me.ConnectVertices(New SdoPoint(lastpt.X, by + rs - rs), New SdoPoint(lstpt.X, by + rs - rs))
                                End If
                                ' rightPList lifts the closing run by rng when the iu range bottom
                                ' coincides with the endOuShape block bottom. The last two
                                ' segments then drop to that level and run to rbsapn inside the iu
                                ' range's left edge.
                                If (_iuRangeRect.Bottom = GetBlockRect(endOuShape.Pin).Bottom) Then
                                    rightPList = rng
                                End If
                                Me.ConnectVertices(New SdoPoint(lstpt.X, by + rs - rs), New SdoPoint(lstpt.X, _iuRangeRect.Bottom - rightPList))
                                Me.ConnectVertices(New SdoPoint(lstpt.X, _iuRangeRect.Bottom - rightPList), New SdoPoint(_iuRangeRect.Left + rbsapn, _iuRangeRect.Bottom - rightPList))
                            Else
                                ' Other shapes on the row get a straight run at by + rs from their
                                ' pin X to the right neighbour's X.
                                Me.ConnectVertices(New SdoPoint(lastpt.X, by + rs), New SdoPoint(rspt.X, by + rs))
                            End If
                        ElseIf (uniLine.Pin.Y = endOuShape.Pin.Y) AndAlso (ouLocation = UnitLocation.Left) AndAlso
                               linkLocation = UnitLocation.Top Then
                            '外部単位が上側の時

                            If uniLine.Equals(endOuShape) = True Then
                                Me.ConnectVertices(bpt1, New SdoPoint(GetBlockRect(uniLine.Pin).Left + rbsapn + rs, by + rs))
                                Me.ConnectVertices(New SdoPoint(GetBlockRect(uniLine.Pin).Left + rbsapn + rs, by + rs), New SdoPoint(GetBlockRect(uniLine.Pin).Left + rbsapn + rs, by))
                                Me.ConnectVertices(New SdoPoint(GetBlockRect(uniLine.Pin).Left + rbsapn + rs, by), New SdoPoint(lastpt.X, by))
                                ' The end column is rbsapn inside the right neighbour's block
                                ' right edge if that edge passes the iu range's left edge.
                                ' Otherwise it is rbsapn inside the iu range's left edge.
                                If GetBlockRect(rspt).Right > _iuRangeRect.Left Then
                                    lstpt.X = GetBlockRect(rspt).Right - rbsapn
                                Else
                                    lstpt.X = _iuRangeRect.Left + rbsapn
                                End If

                                Me.ConnectVertices(New SdoPoint(lastpt.X, by + rs - rs), New SdoPoint(lstpt.X, by + rs - rs))

                            Else
                                Me.ConnectVertices(New SdoPoint(lastpt.X, by + rs), New SdoPoint(rspt.X, by + rs))
                            End If
                        ElseIf (uniLine.Pin.Y = endOuShape.Pin.Y) AndAlso (ouLocation = UnitLocation.Right) AndAlso
                              linkLocation <> UnitLocation.None Then
                            'EndOu単位の単位が右側の場合
                            If uniLine.Equals(endOuShape) = True Then
                                ' When a link location is set, endOuShape only gets a run to
                                ' rbsapn inside its own block's left edge.
                                Me.ConnectVertices(bpt1, New SdoPoint(GetBlockRect(uniLine.Pin).Left + rbsapn, by + rs))
                            Else
                                Me.ConnectVertices(New SdoPoint(lastpt.X, by + rs), New SdoPoint(rspt.X, by + rs))
                            End If
                        Else
                            ' Fallback column: lineMulti on the end row takes the further-left of
                            ' this block and leftTopIuShape; lineMulti on other rows takes this
                            ' block's left plus rbsapn + rng; otherwise it takes the further-left
                            ' of endOuShape and leftTopIuShape.
                            If lineMulti AndAlso (uniLine.Pin.Y = endOuShape.Pin.Y) Then
                                If GetBlockRect(uniLine.Pin).Left > GetBlockRect(leftTopIuShape.Pin).Left Then
                                    lstpt.X = GetBlockRect(leftTopIuShape.Pin).Left + rbsapn
                                Else
                                    lstpt.X = GetBlockRect(uniLine.Pin).Left + rbsapn
                                End If
                            ElseIf lineMulti AndAlso (uniLine.Pin.Y <> endOuShape.Pin.Y) Then
                                lstpt.X = GetBlockRect(uniLine.Pin).Left + rbsapn
                                lstpt.X += rng
                            Else
                                If GetBlockRect(endOuShape.Pin).Left > GetBlockRect(leftTopIuShape.Pin).Left Then
                                    lstpt.X = GetBlockRect(leftTopIuShape.Pin).Left + rbsapn
                                Else
                                    lstpt.X = GetBlockRect(endOuShape.Pin).Left + rbsapn
                                End If

                                If lineMulti Then
                                    lstpt.X += rng
                                End If
                            End If
                            Me.ConnectVertices(bpt1, New SdoPoint(lstpt.X, by + rs))
                        End If
                    Else
                        ' With a left neighbour and no link, endOuShape routes to the larger of
                        ' the two range rights minus rbsapn (900 and 800 give 890). It then drops
                        ' to the iu range bottom and runs to rbsapn inside its left edge.
                        If ouLocation = UnitLocation.Right AndAlso uniLine.Equals(endOuShape) AndAlso
                           linkLocation = UnitLocation.None Then
                            '外部単位が右側の時
                            If _ouRangeRect.Right > _iuRangeRect.Right Then
                                lstpt.X = _ouRangeRect.Right - rbsapn
                            Else
                                lstpt.X = _iuRangeRect.Right - rbsapn
                            End If
                            Me.ConnectVertices(New SdoPoint(lastpt.X, by + rs), New SdoPoint(lstpt.X, by + rs))
                            Me.ConnectVertices(New SdoPoint(lstpt.X, by + rs), New SdoPoint(lstpt.X, _iuRangeRect.Bottom))
                            Me.ConnectVertices(New SdoPoint(lstpt.X, _iuRangeRect.Bottom), New SdoPoint(_iuRangeRect.Left + rbsapn, _iuRangeRect.Bottom))
                        ElseIf ouLocation = UnitLocation.Right AndAlso uniLine.Equals(endOuShape) AndAlso
                               linkLocation <> UnitLocation.None Then
                            '外部単位が右側の時
                            If _ouRangeRect.Right > _iuRangeRect.Left Then
                                lstpt.X = _ouRangeRect.Right - rbsapn
                            Else
                                lstpt.X = _iuRangeRect.Left + rbsapn
                            End If
                            Me.ConnectVertices(New SdoPoint(lastpt.X, by + rs), New SdoPoint(lstpt.X, by + rs))
                        ElseIf ouLocation = UnitLocation.Left AndAlso linkLocation <> UnitLocation.None AndAlso uniLine.Equals(endOuShape) Then
                            '外部単位が左側の時

                            Me.ConnectVertices(New SdoPoint(lastpt.X, by + rs), New SdoPoint(_iuRangeRect.Left + rbsapn, by + rs))
                        Else
                            ' In the general case the route doglegs at the left neighbour's X +
                            ' rng to its snapped top level and ends on its top-edge midpoint.
                            ' Without an exact shape match it ends at lstpt.
                            Dim lstptshape As Belnedex.DrawingObjects.SdoShape = GetShape(ouRectList, lstpt)
                            If Not lstptshape Is Nothing Then
                                Dim yy As Integer = Math.Ceiling(Math.Round(lstptshape.Pin.Y + (lstptshape.Height / 2)) * 0.1) * 10 + rng
                                Me.ConnectVertices(bpt1, New SdoPoint(lstptshape.Pin.X + rng, yy))
                                Me.ConnectVertices(New SdoPoint(lstptshape.Pin.X + rng, yy), New SdoPoint(lstptshape.Pin.X, lstptshape.Pin.Y + (lstptshape.Height / 2)))
                            Else
                                Me.ConnectVertices(bpt1, New SdoPoint(lstpt.X + rng, by + rs))
                                Me.ConnectVertices(New SdoPoint(lstpt.X + rng, by + rs), New SdoPoint(lstpt.X, lstpt.Y))
                            End If
                        End If
                    End If
                End If
            Next


        End Sub


        ''' <summary>
        ''' Performs a linear search that returns the first shape whose pin equals pt by exact
        ''' Double comparison with no tolerance. It returns Nothing for an empty list or when no pin
        ''' matches.
        ''' </summary>
        Private Function GetShape(ByVal shapeList As List(Of Belnedex.DrawingObjects.SdoShape), ByVal pt As SdoPoint) As Belnedex.DrawingObjects.SdoShape
            For Each s As Belnedex.DrawingObjects.SdoShape In shapeList
                If s.Pin.X = pt.X AndAlso
                   s.Pin.Y = pt.Y Then
                    Return s
                End If
            Next

            Return Nothing
        End Function

#End Region

    End Class

End Namespace

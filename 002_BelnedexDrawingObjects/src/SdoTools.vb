Option Strict On
Option Explicit On
Option Infer Off

Imports System.Math
Imports System.Collections.Generic
Imports System.Drawing

Public Class SdoTools

    '連続するベジェデータを作成する時に３コマンド目以降を作成するに時に利用
    '引数情報:
    '   pr  :前のデータの２つ前の頂点
    '   p0  :前データの頂点
    '   p1  :現在の頂点
    '   p2  :前データの１つ後の頂点
    '戻り値:
    '   現在の頂点からコントロールポイント0、コントロールポイント1の座標
    Public Shared Function GetBezierCvt(ByRef pr As SdoPoint, _
                                        ByRef p0 As SdoPoint, _
                                        ByRef p1 As SdoPoint, _
                                        ByRef p2 As SdoPoint) As SdoPoint4

        ' Builds one cubic segment from p0 to p1. Both handles have length 0.3 times the chord
        ' p0-p1: the first leaves p0 parallel to the direction pr→p1, and the second leaves p1
        ' parallel to the direction p2→p0. Worked example: p0=(0,0), p1=(10,0), pr=(-10,0),
        ' p2=(20,0) gives chord 10 and handle length c=3, so X2=(3,0) and X3=(10-3,0)=(7,0). The
        ' result is (0,0),(3,0),(7,0),(10,0).
        Const pn As Double = 0.3
        Dim t As SdoPoint4
        Dim w As Double

        Dim a As Double
        Dim b As Double
        Dim c As Double

        t.X1 = p0.X
        t.Y1 = p0.Y
        t.X4 = p1.X
        t.Y4 = p1.Y
        a = t.X4 - t.X1
        b = t.Y4 - t.Y1
        'コントロールポイント0の点の設定
        c = pn * Sqrt(a * a + b * b)
        a = p1.X - pr.X
        b = p1.Y - pr.Y
        w = Sqrt(a * a + b * b)
        ' When pr and p1 coincide the direction has zero length; the handle is then placed on p0
        ' instead of dividing by zero, so that end of the segment has no handle offset.
        If w <> 0 Then
            t.X2 = t.X1 + c * a / w
            t.Y2 = t.Y1 + c * b / w
        Else
            t.X2 = t.X1
            t.Y2 = t.Y1
        End If
        'コントロールポイント1の点の設定
        a = p0.X - p2.X
        b = p0.Y - p2.Y
        w = Sqrt(a * a + b * b)
        ' Same guard for the second handle: if p0 and p2 coincide, the handle is placed on p1
        ' itself.
        If w <> 0 Then
            t.X3 = t.X4 + c * a / w
            t.Y3 = t.Y4 + c * b / w
        Else
            t.X3 = t.X4
            t.Y3 = t.Y4
        End If
        GetBezierCvt = t

    End Function

    'ベジェ曲線上の座標を取得する
    '引数情報:
    '   q   :ベジェデータ
    '   t   :取得する座標情報(0>=t<=1の間で取得)
    '戻り値:
    '   引数の条件の座標情報
    Public Shared Function GetBezierData(ByRef q As SdoPoint4, ByRef t As Double) As SdoPoint
        ' Evaluates the cubic Bernstein form with q2 = 1 - t, using X1..X4 and Y1..Y4 as the four
        ' control points in order, so t=0 yields (X1,Y1) and t=1 yields (X4,Y4). Worked example
        ' with (0,0),(3,0),(7,0),(10,0) and t=0.5: the weights are 1/8, 3/8, 3/8 and 1/8, so X = 0
        ' + 1.125 + 2.625 + 1.25 = 5. Values of t outside 0..1 are not rejected and extend the
        ' polynomial beyond the end points.
        Dim q2 As Double
        q2 = 1 - t
        GetBezierData.X = q2 * q2 * q2 * q.X1 + 3 * q2 * q2 * t * q.X2 + 3 * q2 * t * t * q.X3 + t * t * t * q.X4
        GetBezierData.Y = q2 * q2 * q2 * q.Y1 + 3 * q2 * q2 * t * q.Y2 + 3 * q2 * t * t * q.Y3 + t * t * t * q.Y4
    End Function

    '３点からなる座標から円の中心、半径を求める
    '引数情報:
    '   pt1 :３点の一つ目
    '   pt2 :３点の二つ目
    '   pt3 :３点の三つ目
    '戻り値:
    '   cpt :円の中心点
    '   R   :半径
    '戻り値:
    '   True:円の情報が取得された
    Public Shared Function GetCircleData(ByRef pt1 As SdoPoint, ByRef pt2 As SdoPoint, ByRef pt3 As SdoPoint, ByRef cpt As SdoPoint, ByRef R As Double) As Boolean
        ' Fits the circle through three points by moving the origin to pt1. The circle then passes
        ' through the origin and satisfies x²+y² = 2·cx·x + 2·cy·y for both pt2-pt1 and pt3-pt1;
        ' solving these two equations gives the centre offset (cx, cy), and R is its distance from
        ' the origin. Returns False for collinear points, a zero divisor or any exception raised
        ' in the block. Worked example: pt1=(0,0), pt2=(2,0), pt3=(0,2) gives centre (1,1) and R =
        ' √2.
        GetCircleData = True
        Try
            Dim w As Double
            Dim cx As Double
            Dim cy As Double
            Dim tx As Double
            Dim ty As Double
            Dim vx As Double
            Dim vy As Double
            Dim t As Double

            ' t holds pt2 relative to pt1, and v holds pt3 relative to pt1.
            tx = pt2.X - pt1.X
            ty = pt2.Y - pt1.Y
            vx = pt3.X - pt1.X
            vy = pt3.Y - pt1.Y
            ' cy is later divided by 2·ty, so when pt2 shares pt1's Y the roles of pt2 and pt3 are
            ' swapped; the circle through three points does not depend on their order. In the
            ' example, t=(2,0) and v=(0,2) become t=(0,2) and v=(2,0).
            If ty = 0 Then
                t = tx
                w = ty
                tx = vx
                ty = vy
                vx = t
                vy = w
            End If

            ' w is four times the cross product vx·ty - tx·vy. It is zero when the three points
            ' lie on one line or two of them coincide, and then no single circle exists. In the
            ' example, w = 4·2·2 - 0 = 16.
            w = 4 * vx * ty - 4 * tx * vy
            If w = 0 Then
                GetCircleData = False
                Exit Function
            End If
            t = 2 * ty
            If t = 0 Then
                GetCircleData = False
                Exit Function
            End If
            ' cx comes from eliminating cy between the two circle equations, and cy is then
            ' recovered from the equation for t. In the example, cx = (2·2·4)/16 = 1 and cy = (0 -
            ' 0 + 4)/4 = 1.
            cx = (2 * ty * vx ^ 2 + 2 * ty * vy ^ 2 - 2 * vy * tx ^ 2 - 2 * vy * ty ^ 2) / w
            cy = (tx ^ 2 - 2 * tx * cx + ty ^ 2) / t
            R = Sqrt(cx ^ 2 + cy ^ 2)

            ' A radius above SdoConstants.MaxValueRadius is reported as R = 0, with the centre set
            ' to the midpoint of pt1 and pt2, while the function still returns True; callers must
            ' test R as well as the result.
            If R > SdoConstants.MaxValueRadius Then
                R = 0
                cpt = GetMiddlePoint(pt1, pt2)
            Else
                cpt.X = cx + pt1.X
                cpt.Y = cy + pt1.Y
            End If

        Catch
            ' Any exception raised inside the block becomes a False result instead of propagating.
            GetCircleData = False
        End Try
    End Function

    '線分の端点同士が一致するかチェックする
    '引数情報:
    '   l1p1:線分１の端点１
    '   l1p2:線分１の端点２
    '   l2p1:線分２の端点１
    '   l2p2:線分２の端点２
    '戻り値:
    '   True:端点が一致する
    Public Shared Function LineTipOnLineTip(ByVal l1p1 As SdoPoint, ByVal l1p2 As SdoPoint, ByVal l2p1 As SdoPoint, ByVal l2p2 As SdoPoint) As Boolean
        '端点ー端点
        If l1p1.Identical(l2p1) OrElse l1p1.Identical(l2p2) OrElse l1p2.Identical(l2p1) OrElse l1p2.Identical(l2p2) Then Return True
        ' True as soon as one of the four endpoint pairings passes SdoPoint.Identical; otherwise
        ' False.
        Return False
    End Function

    '重なり(完全一致を含む)チェック
    '引数情報:
    '   l1p1:線分１の端点１
    '   l1p2:線分１の端点２
    '   l2p1:線分２の端点１
    '   l2p2:線分２の端点２
    '戻り値:
    '   True:重なり
    '説明:
    '   線分１も線分２も最低線長が0.0101必要
    Public Shared Function LineOverlap(ByVal l1p1 As SdoPoint, ByVal l1p2 As SdoPoint, ByVal l2p1 As SdoPoint, ByVal l2p2 As SdoPoint) As Boolean

        ' When the segments share an endpoint, they overlap only if the far end of one lies on the
        ' other, so two segments meeting end to end at a single point give False. Otherwise at
        ' least two endpoints must lie on the other segment: either both ends of one lie inside
        ' the other, or one end of each lies inside the other. Example: (0,0)-(10,0) and
        ' (5,0)-(15,0) give True, because (10,0) lies on the second and (5,0) on the first.
        ' (0,0)-(10,0) and (10,0)-(20,0) give False.
        Dim blnResult As Boolean = False
        If l1p1.Identical(l2p1) Then
            If PointOnLine(l1p2, l2p1, l2p2) OrElse PointOnLine(l2p2, l1p1, l1p2) Then
                blnResult = True
            End If
        ElseIf l1p2.Identical(l2p1) Then
            If PointOnLine(l1p1, l2p1, l2p2) OrElse PointOnLine(l2p2, l1p1, l1p2) Then
                blnResult = True
            End If
        ElseIf l1p1.Identical(l2p2) Then
            If PointOnLine(l1p2, l2p1, l2p2) OrElse PointOnLine(l2p1, l1p1, l1p2) Then
                blnResult = True
            End If
        ElseIf l1p2.Identical(l2p2) Then
            If PointOnLine(l1p1, l2p1, l2p2) OrElse PointOnLine(l2p1, l1p1, l1p2) Then
                blnResult = True
            End If
        Else
            ' These branches handle segments with no shared endpoint. A single endpoint on the
            ' other segment is only a touch or a crossing, so each True here needs a second
            ' endpoint confirmed.
            If PointOnLine(l1p1, l2p1, l2p2) Then
                If PointOnLine(l1p2, l2p1, l2p2) Then
                    blnResult = True
                ElseIf PointOnLine(l2p1, l1p1, l1p2) Then
                    blnResult = True
                ElseIf PointOnLine(l2p2, l1p1, l1p2) Then
                    blnResult = True
                End If
            ElseIf PointOnLine(l1p2, l2p1, l2p2) Then
                If PointOnLine(l2p1, l1p1, l1p2) Then
                    blnResult = True
                ElseIf PointOnLine(l2p2, l1p1, l1p2) Then
                    blnResult = True
                End If
            Else
                If PointOnLine(l2p1, l1p1, l1p2) Then
                    If PointOnLine(l2p2, l1p1, l1p2) Then
                        blnResult = True
                    End If
                End If
            End If
        End If
        Return blnResult
    End Function

    '線と線が交差している座標を取得する
    '引数情報:
    '   l1p1 :線分１の端点
    '   l1p2 :線分１の端点
    '   l2p1 :線分２の端点
    '   l2p2 :線分２の端点
    '戻り値:
    '   intersectPoint:取得した座標情報
    '   True:取得できた時
    '注意:交点が線分上に無い場合は交点が線分上に来る点の座標を返す
    Public Shared Function GetLineIntersectPoint(ByRef l1p1 As SdoPoint, ByRef l1p2 As SdoPoint, _
                                                 ByRef l2p1 As SdoPoint, ByRef l2p2 As SdoPoint, _
                                                 ByRef intersectPoint As SdoPoint) As Boolean

        ' Finds where segment 2 meets segment 1. Segment 2 and l1p2 are rotated about l1p1 by
        ' minus the angle of segment 1, so that segment 1 runs from l1p1 along +X to q. The
        ' crossing is then found on the horizontal line Y = l1p1.Y and rotated back. Returns False
        ' when there is no crossing within SdoConstants.EqualPointPermitRange; in that case
        ' intersectPoint.X may already have been overwritten.
        Dim w As Double
        Dim t As Double
        Dim q As SdoPoint
        Dim v As SdoPoint
        Dim u As SdoPoint

        '端点ー端点は、端点の座標を返す
        GetLineIntersectPoint = True
        ' Shared endpoints short-circuit: the common point is returned without any rotation, which
        ' also covers collinear segments that only meet end to end.
        If l1p1.Identical(l2p1) Then intersectPoint = l1p1 : Exit Function
        If l1p1.Identical(l2p2) Then intersectPoint = l1p1 : Exit Function
        If l1p2.Identical(l2p1) Then intersectPoint = l1p2 : Exit Function
        If l1p2.Identical(l2p2) Then intersectPoint = l1p2 : Exit Function

        '線分Aの端点と線分Bを、線分Aの端点１（起点）中心に角度分回転する
        w = GetLineAngle(l1p1, l1p2)
        ' After this rotation, q lies on Y = l1p1.Y at X = l1p1.X plus the length of segment 1 (up
        ' to rounding). "Inside segment 1" therefore becomes l1p1.X ≤ X ≤ q.X.
        q = GetRotationPoint(l1p2, l1p1, -w)
        v = GetRotationPoint(l2p1, l1p1, -w)
        u = GetRotationPoint(l2p2, l1p1, -w)

        Dim blnOK As Boolean = False
        ' Parallel case, where segment 2 is horizontal after rotation. It counts only when it lies
        ' on segment 1's line. The first of v and u whose X falls inside segment 1's X range is
        ' then returned, so for overlapping collinear segments the result is one endpoint of
        ' segment 2 rather than a unique crossing.
        If SdoPoint.IdenticalPointValue(u.Y, v.Y) Then
            If SdoPoint.IdenticalPointValue(v.Y, l1p1.Y) Then
                If v.X >= l1p1.X - SdoConstants.EqualPointPermitRange AndAlso v.X <= q.X + SdoConstants.EqualPointPermitRange Then
                    intersectPoint.X = v.X
                    blnOK = True
                ElseIf u.X >= l1p1.X - SdoConstants.EqualPointPermitRange AndAlso u.X <= q.X + SdoConstants.EqualPointPermitRange Then
                    intersectPoint.X = u.X
                    blnOK = True
                End If
            End If
        Else
            ' These two tests reject segment 2 when both its ends are above, or both are below,
            ' segment 1's line by more than the tolerance; an end touching the line passes.
            If v.Y >= l1p1.Y - SdoConstants.EqualPointPermitRange OrElse u.Y >= l1p1.Y - SdoConstants.EqualPointPermitRange Then
                If v.Y <= l1p1.Y + SdoConstants.EqualPointPermitRange OrElse u.Y <= l1p1.Y + SdoConstants.EqualPointPermitRange Then
                    ' A vertical segment 2 crosses at its own X, so no interpolation is needed.
                    If SdoPoint.IdenticalPointValue(v.X, u.X) Then
                        intersectPoint.X = v.X
                    Else
                        ' Otherwise the crossing X is interpolated along segment 2: X = v.X - (v.Y
                        ' - l1p1.Y)·(u.X - v.X)/(u.Y - v.Y), with differences inside the point
                        ' tolerance taken as zero. Example: segment 1 is (0,0)-(10,0), whose angle
                        ' is 0 so nothing rotates, and segment 2 is (2,-2)-(6,2). Then a = -2, b =
                        ' 4, c = -8 and X = 2 + 8/4 = 4, giving (4,0).
                        Dim a As Double
                        Dim b As Double
                        Dim c As Double

                        If SdoPoint.IdenticalPointValue(v.Y, l1p1.Y) Then
                            a = 0
                        Else
                            a = v.Y - l1p1.Y
                        End If
                        If SdoPoint.IdenticalPointValue(u.X, v.X) Then
                            b = 0
                        Else
                            b = u.X - v.X
                        End If
                        c = a * b

                        If SdoPoint.IdenticalPointValue(v.X, c) Then
                            intersectPoint.X = v.X - c / (u.Y - v.Y)
                        Else
                            intersectPoint.X = v.X - c / (u.Y - v.Y)
                        End If
                    End If
                    ' The crossing on segment 2's line must also fall within segment 1's X range,
                    ' widened by the tolerance at both ends.
                    If intersectPoint.X >= l1p1.X - SdoConstants.EqualPointPermitRange Then
                        If intersectPoint.X <= q.X + SdoConstants.EqualPointPermitRange Then
                            blnOK = True
                        End If
                    End If
                End If
            End If
        End If
        ' Only a successful result has its Y placed on segment 1's line and is rotated back by w
        ' into drawing coordinates.
        If blnOK Then
            intersectPoint.Y = l1p1.Y
            intersectPoint = GetRotationPoint(intersectPoint, l1p1, w)
        Else
            GetLineIntersectPoint = False
        End If
    End Function

    '直線上の点の座標を示し、その点に最も近い点を取得する
    '引数情報:
    '   x         :直線上の点の座標X
    '   y         :直線上の点の座標Y
    '   linePoint1:直線の端点１
    '   linePoint2:直線の端点２
    Public Shared Function GetPointNearDistanceLine(ByVal x As Double, ByVal y As Double, _
                                                    ByRef linePoint1 As SdoPoint, ByRef linePoint2 As SdoPoint) As SdoPoint
        ' Returns the point of segment linePoint1-linePoint2 nearest to (x, y). The point is
        ' rotated into the frame where the segment runs along +X from linePoint1, and its X
        ' decides between the perpendicular foot and one of the two ends. Example: segment
        ' (0,0)-(10,0) maps (4,3) to (4,0), (-2,3) to (0,0) and (12,1) to (10,0).
        GetPointNearDistanceLine = Nothing
        Dim point As SdoPoint = New SdoPoint(x, y)
        If point.Identical(linePoint1) Then Return linePoint1
        If point.Identical(linePoint2) Then Return linePoint2

        Dim r As Double = GetLineAngle(linePoint1, linePoint2)
        Dim pt2 As SdoPoint = GetRotationPoint(linePoint2, linePoint1, -r)
        Dim pt As SdoPoint = GetRotationPoint(point, linePoint1, -r)
        ' An X equal to the start or beyond it (IdenticalPointValue tolerance) keeps the foot;
        ' otherwise the start is nearest. The inner test does the same against the rotated end
        ' pt2.
        If SdoPoint.IdenticalPointValue(pt.X, linePoint1.X) OrElse pt.X >= linePoint1.X Then
            If SdoPoint.IdenticalPointValue(pt.X, pt2.X) OrElse pt.X <= pt2.X Then
                pt.Y = linePoint1.Y
                GetPointNearDistanceLine = GetRotationPoint(pt, linePoint1, r)
            Else
                GetPointNearDistanceLine = linePoint2
            End If
        Else
            GetPointNearDistanceLine = linePoint1
        End If
    End Function

    '座標情報が線分上の座標かチェックする
    '引数情報:
    '   p  :座標情報
    '   lp1:端点１
    '   lp2:端点２
    '戻り値:
    '   True:線分上の座標
    Public Shared Function PointOnLine(ByRef p As SdoPoint, ByRef lp1 As SdoPoint, ByRef lp2 As SdoPoint) As Boolean
        '端点との完全一致チェック
        If p.Identical(lp1) Then Return True
        If p.Identical(lp2) Then Return True

        ' Uses the same rotation as GetPointNearDistanceLine. The point is on the segment when its
        ' rotated Y matches the rotated end pt2.Y and its X lies between lp1.X and pt2.X, with
        ' each comparison allowing equality through IdenticalPointValue.
        PointOnLine = False
        Dim w As Double = GetLineAngle(lp1, lp2)
        Dim pt2 As SdoPoint = GetRotationPoint(lp2, lp1, -w)
        Dim pt As SdoPoint = GetRotationPoint(p, lp1, -w)
        If SdoPoint.IdenticalPointValue(pt.Y, pt2.Y) Then
            If SdoPoint.IdenticalPointValue(pt.X, lp1.X) OrElse pt.X > lp1.X Then
                If SdoPoint.IdenticalPointValue(pt.X, pt2.X) OrElse pt.X < pt2.X Then
                    PointOnLine = True
                End If
            End If
        End If
    End Function

    '座標が楕円上に存在するかチェックする
    '引数情報:
    '   x1         :中心座標X
    '   y1         :中心座標Y
    '   x2         :楕円の終了座標
    '   y2         :楕円の終了座標
    '   x          :チェックする座標X
    '   y          :チェックする座標Y
    Public Shared Function PointOnEllipse(ByVal x1 As Double, ByVal y1 As Double, _
                                          ByVal x2 As Double, ByVal y2 As Double, _
                                          ByVal x As Double, ByVal y As Double, _
                                          Optional ByVal permitRange As Double = 0) As Boolean
        ' Treats (x1,y1) and (x2,y2) as opposite corners of the ellipse's bounding box: the centre
        ' is their midpoint and the radii are half the width and half the height. The point counts
        ' as on the ellipse when it is inside the ellipse enlarged by permitRange on both radii
        ' and not strictly inside the ellipse shrunk by permitRange. Example: corners (0,0),(10,6)
        ' with permitRange 0.5. For (10,3), 5/5.5 ≤ 1 and 5/4.5 ≥ 1, so the result is True; the
        ' centre (5,3) fails the inner test, so it gives False.
        PointOnEllipse = False
        Dim ex As Double = (x1 + x2) / 2
        Dim ey As Double = (y1 + y2) / 2
        Dim rx As Double = Abs(ex - x1)
        Dim ry As Double = Abs(ey - y1)
        Dim w As Double = (ex - x) / (rx + permitRange)
        Dim t As Double = (ey - y) / (ry + permitRange)
        If Sqrt(w * w + t * t) > 1 Then Exit Function
        ' The shrunk ellipse is used only when both radii exceed permitRange; for a thinner
        ' ellipse every point inside the enlarged one counts. With the default permitRange of 0,
        ' the two tests together demand a normalised distance of exactly 1.
        If rx > permitRange AndAlso ry > permitRange Then
            w = (ex - x) / (rx - permitRange)
            t = (ey - y) / (ry - permitRange)
            If Sqrt(w * w + t * t) < 1 Then Exit Function
        End If
        PointOnEllipse = True
    End Function

    '座標を回転し、回転した後の座標を取得する
    '引数情報:
    '   targetPoint :対象座標情報
    '   keepPoint   :保留座標
    '   angle       :回転角度(ラジアン角)
    '戻り値:
    '   回転した後の座標
    Public Shared Function GetRotationPoint(ByRef targetPoint As SdoPoint, ByRef centerPoint As SdoPoint, ByVal angle As Double) As SdoPoint

        ' Rotates targetPoint about centerPoint by angle radians, counterclockwise when X grows
        ' right and Y grows up. With cos(-angle) and sin(-angle) and the sign in the Y row, the
        ' formulas equal the usual rotation matrix. Example: (1,0) about (0,0) by π/2 gives X = 0
        ' and Y = 1. An angle of exactly 0 returns the input unchanged.
        If angle = 0 Then Return targetPoint

        Dim cosa As Double = Cos(-angle)
        Dim sina As Double = Sin(-angle)

        '図面座標と回転座標との差(抽出)
        Dim r As SdoPoint = New SdoPoint
        ' Offsets within the point tolerance are left at zero. A tiny residue on one axis is
        ' therefore dropped instead of being rotated into the other axis.
        If Not SdoPoint.IdenticalPointValue(targetPoint.X, centerPoint.X) Then
            r.X = targetPoint.X - centerPoint.X
        End If
        If Not SdoPoint.IdenticalPointValue(targetPoint.Y, centerPoint.Y) Then
            r.Y = targetPoint.Y - centerPoint.Y
        End If

        Dim p As SdoPoint
        p.X = r.X * cosa + r.Y * sina + centerPoint.X
        p.Y = -r.X * sina + r.Y * cosa + centerPoint.Y

        Return p

    End Function

    '座標１と座標２の中心を取得する
    '引数情報:
    '   p1:座標１
    '   p2:座標２
    '戻り値:
    '   座標１と座標２の中心
    Public Shared Function GetMiddlePoint(ByRef p1 As SdoPoint, ByRef p2 As SdoPoint) As SdoPoint
        Dim o As SdoPoint
        o.X = (p1.X + p2.X) / 2
        o.Y = (p1.Y + p2.Y) / 2
        Return o
    End Function

    '中心座標を軸とした角度線を求める
    '引数情報:
    '   centerPoint:中心座標
    '   anglePoint :角度がかかわる座標
    '戻り値:
    '   ラジアン角度(0～1.8π)
    Public Shared Function GetLineAngle(ByVal centerPoint As SdoPoint, ByVal anglePoint As SdoPoint) As Double
        ' Returns the direction of the vector centerPoint→anglePoint in radians, counterclockwise
        ' from +X, in the range 0 ≤ angle < 2π. The vector is turned by whole quarter turns into
        ' the first quadrant, with v counting them, and the remaining angle comes from Atan. A
        ' zero vector returns 0. Example: (-1,1) is turned once (v=1) to (1,1); Atan(1) = π/4, so
        ' the result is π/2 + π/4 = 3π/4. (0,-1) gives v=3 and a result of 3π/2.
        Dim w As Double = anglePoint.X - centerPoint.X
        Dim t As Double = anglePoint.Y - centerPoint.Y

        GetLineAngle = 0
        Dim v As Integer
        Dim u As Double
        If w >= 0 Then
            If t >= 0 Then
                v = 0
            Else
                v = 3
                u = w
                w = -t
                t = u
            End If
        Else
            If t >= 0 Then
                v = 1
                u = w
                w = t
                t = -u
            Else
                v = 2
                w = -w
                t = -t
            End If
        End If

        ' When t exceeds w, the complement π/2 - Atan(w/t) is used, so the division is by the
        ' larger component and the Atan argument stays at most 1.
        If t > w Then
            If t <> 0 Then
                u = PI / 2 - Atan(w / t)
            Else
                u = 0
            End If
        Else
            If w <> 0 Then
                u = Atan(t / w)
            Else
                u = 0
            End If
        End If
        Return u + v * PI / 2
    End Function

    '座標１と座標２の２点の距離を求める
    '引数情報:
    '   p1:座標１
    '   p2:座標２
    '戻り値:
    '   距離
    Public Shared Function GetPointDistance(ByRef p1 As SdoPoint, ByRef p2 As SdoPoint) As Double
        Return GetPointDistance(p1.X, p1.Y, p2.X, p2.Y)
    End Function

    '座標１と座標２の２点の距離を求める
    '引数情報:
    '   x1:座標１のX
    '   y1:座標１のY
    '   x2:座標２のX
    '   y2:座標２のY
    '戻り値:
    '   距離
    Public Shared Function GetPointDistance(ByVal x1 As Double, ByVal y1 As Double, _
                                            ByVal x2 As Double, ByVal y2 As Double) As Double
        Return Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2)
    End Function

    '片目の座標が領域内にあるかチェックする
    '引数情報:
    '   rect :領域
    '   point:座標
    '戻り値:
    '   True:座標が領域内にある
    Public Shared Function PointInRect(ByRef rect As SdoRectRegion, ByRef point As SdoPoint) As Boolean
        Return PointInRect(rect, point.X, point.Y)
    End Function

    '片目の座標が領域内にあるかチェックする
    '引数情報:
    '   rect:領域
    '   x   :座標X
    '   y   :座標Y
    '戻り値:
    '   True:座標が領域内にある
    Public Shared Function PointInRect(ByRef rect As SdoRectRegion, ByVal x As Double, ByVal y As Double) As Boolean
        '戻り値初期化
        PointInRect = False
        ' Inclusive test with a fixed margin of 1/10000 on every side. It assumes X1 ≤ X2 and Y1 ≤
        ' Y2, the layout GetLineRect produces. Example: with X1=0 and X2=10, x = 10.00005 is
        ' inside and x = 10.0002 is outside.
        If x < rect.X1 - 1 / 10000# Then Exit Function
        If x > rect.X2 + 1 / 10000# Then Exit Function
        If y < rect.Y1 - 1 / 10000# Then Exit Function
        If y > rect.Y2 + 1 / 10000# Then Exit Function
        PointInRect = True
    End Function

    '片目の座標が円内にあるかチェックする
    '引数情報:
    '   centerPoint:中心点
    '   radius     :半径
    '   x          :座標X
    '   y          :座標Y
    '戻り値:
    '   True:座標が円内にある
    Public Shared Function PointInCircle(ByRef centerPoint As SdoPoint, ByVal radius As Double, ByVal x As Double, ByVal y As Double) As Boolean
        ' A point exactly on the circle counts as inside; no tolerance is added.
        Return Sqrt((centerPoint.X - x) ^ 2 + (centerPoint.Y - y) ^ 2) <= radius
    End Function

    '線と座標の距離を求める
    '引数情報:
    '   linePoint1:線の端点
    '   linePoint2:線の端点
    '   point     :座標
    '戻り値:
    '   距離
    Public Shared Function GetDistanceLineAndPoint(ByRef linePoint1 As SdoPoint, ByRef linePoint2 As SdoPoint, ByRef point As SdoPoint) As Double
        ' Gives the distance to the segment, not to the infinite line, because the nearest point
        ' is clamped to the ends. Example: (12,0) against (0,0)-(10,0) gives 2.
        Dim pt As SdoPoint = GetPointNearDistanceLine(point.X, point.Y, linePoint1, linePoint2)
        GetDistanceLineAndPoint = Sqrt((pt.X - point.X) ^ 2 + (pt.Y - point.Y) ^ 2)
    End Function

    '多角形の面積を取得する
    '引数情報:
    '   points  :多角形を構成する座標情報
    '戻り値:
    '   面積
    Public Shared Function GetPolygonArea(ByVal points As SdoPointCollection) As Double
        GetPolygonArea = 0
        If points.Count < 3 Then Exit Function
        ' Shoelace formula: the closing term pairs the last point with the first, each consecutive
        ' pair is added, and the sum is halved. The sign is positive when the points run
        ' counterclockwise with Y up, and CreatePolygon relies on this sign. A repeated first
        ' point at the end adds zero, so closed and open lists give the same value. Example:
        ' (0,0),(1,0),(1,1),(0,1) gives (0 + 0 + 1 + 1)/2 = 1.
        GetPolygonArea = points.Item(points.Count - 1).X * points.Item(0).Y - points.Item(0).X * points.Item(points.Count - 1).Y
        For i As Integer = 0 To points.Count - 2
            GetPolygonArea = GetPolygonArea + points.Item(i).X * points.Item(i + 1).Y - points.Item(i + 1).X * points.Item(i).Y
        Next
        GetPolygonArea = GetPolygonArea / 2
    End Function

    '多角形の中に存在する座標を取得するける
    '引数情報:
    '   points  :多角形を構成する座標情報
    '戻り値:
    '   多角形の中に存在する座標
    Public Shared Function GetPolygonInPoint(ByVal points As SdoPointCollection) As SdoPoint
        ' Searches for a point that PointInPolygon accepts. It slides a window of three
        ' consecutive vertices, starting with the last two and the first, and takes each
        ' triangle's centroid from GetTriangleCenter. The first centroid that is not one of the
        ' triangle's vertices and that lies in the polygon is returned. For a concave polygon,
        ' centroids of triangles across reflex corners fall outside and are passed over. With
        ' fewer than three points, or when nothing qualifies, the default New SdoPoint is
        ' returned.
        GetPolygonInPoint = New SdoPoint
        If points.Count < 3 Then Exit Function

        'ポイント３点を取得：一つ目のポイントの三番目移行に対して順番にポイントを取得する
        Dim point0 As SdoPoint = points.Item(points.Count - 2)
        Dim point1 As SdoPoint = points.Item(points.Count - 1)
        Dim point2 As SdoPoint = Nothing
        For i As Integer = 0 To points.Count - 3
            point2 = points.Item(i)

            'ポイント３点から三角形の中心座標を求め、中心座標が線分上に無いことを確認する
            Dim pointT As SdoPoint = GetTriangleCenter(point0, point1, point2)
            If pointT.Identical(point0) = False AndAlso pointT.Identical(point1) = False AndAlso pointT.Identical(point2) = False Then
                If PointInPolygon(points, pointT) Then
                    Return pointT
                End If
            End If

            ' The window advances by one vertex: the second and third points become the first and
            ' second of the next triple.
            point0 = point1
            point1 = point2
        Next
    End Function

    '領域の中に存在する座標を取得するける
    '引数情報:
    '   regionPoints     :領域１の外枠座標の集合
    '   regionChildPoints:領域１の内枠座標の集合
    '戻り値:
    '   領域の中に存在する座標
    Public Shared Function GetRegionInPoint(ByVal regionPoints As SdoPointCollection, _
                                            ByVal regionChildPoints() As SdoPointCollection, ByVal regionChildPointCount As Integer) As SdoPoint

        ' With holes, the point is sought between the outline and the holes. For each outline
        ' vertex and each non-empty hole, the code takes the midpoint between the vertex and the
        ' hole's nearest vertex (found by GetNearPointIndex) and tests it with PointInRegion. The
        ' first midpoint inside the outline and outside every hole is returned; if none passes,
        ' the default New SdoPoint is returned.
        GetRegionInPoint = New SdoPoint

        '内枠が存在しない場合、外枠に内接する座標を取得し戻す
        If regionChildPointCount = 0 Then
            ' Without holes, the triangle-centroid search of GetPolygonInPoint is used directly.
            Return GetPolygonInPoint(regionPoints)
        End If

        '外枠の各頂点と内枠の最寄り座標との中点から領域内部座標を取得する
        For i As Integer = 0 To regionPoints.Count - 1
            Dim anglePoint As SdoPoint = regionPoints.Item(i)

            For j As Integer = 0 To regionChildPointCount - 1
                Dim childPoints As SdoPointCollection = regionChildPoints(j)
                If childPoints.Count = 0 Then Continue For

                Dim n As Integer = childPoints.GetNearPointIndex(anglePoint)

                'ラインの中心座標を取得し、内部座標かチェックする
                Dim midPt As SdoPoint = SdoTools.GetMiddlePoint(childPoints.Item(n), anglePoint)
                If PointInRegion(regionPoints, regionChildPoints, regionChildPointCount, midPt) Then
                    Return midPt
                End If
            Next
        Next
    End Function

    '三角形の中心座標を取得する
    '引数情報:
    '   point1:三角形を表す座標１
    '   point2:三角形を表す座標２
    '   point3:三角形を表す座標３
    '戻り値:
    '   三角形の中心座標
    Public Shared Function GetTriangleCenter(ByVal point1 As SdoPoint, ByVal point2 As SdoPoint, ByVal point3 As SdoPoint) As SdoPoint
        ' The centroid is found as the crossing of two medians: point1 to the middle of
        ' point2-point3, and point2 to the middle of point3-point1. Example: (0,0),(6,0),(0,6)
        ' gives the medians (0,0)-(3,3) and (6,0)-(0,3), which cross at (2,2).
        Dim midPt1 As SdoPoint = GetMiddlePoint(point2, point3)
        Dim midPt2 As SdoPoint = GetMiddlePoint(point3, point1)

        GetTriangleCenter = New SdoPoint
        ' The Boolean from GetLineIntersectPoint is not checked. If the call returns False, the
        ' result keeps the default point or an X already written by the call.
        GetLineIntersectPoint(point1, midPt1, point2, midPt2, GetTriangleCenter)
    End Function

    '多角形の中心を取得する
    '引数情報:
    '   points:多角形を表す座標の集合
    '戻り値:
    '   多角形の中心座標
    '採用根拠:
    '   1:座標が三点以上存在すること
    '   2:直線が連続でないこと
    Public Shared Function GetPolygonCenter(ByVal points As SdoPointCollection) As SdoPoint
        ' Averages only the vertices where the direction changes. The angle from the previous
        ' vertex and the angle to the next vertex (with wrap-around) are compared with
        ' IdenticalAngle, so points in the middle of a straight run do not pull the average.
        ' Example: (0,0),(1,0),(2,0),(2,2),(0,2) skips (1,0) and averages the four corners to
        ' (1,1). An empty collection returns (0,0).
        GetPolygonCenter = New SdoPoint(0, 0)
        If points.Count < 1 Then Exit Function

        Dim p As Double = 0
        Dim q As Double = 0
        Dim n As Integer = 0

        Dim i As Integer
        For i = 0 To points.Count - 1
            Dim w1 As Double = GetLineAngle _
                (points.Item(If((i - 1) >= 0, i - 1, points.Count - 1)), _
                 points.Item(i))
            Dim w2 As Double = GetLineAngle _
                (points.Item(i), _
                 points.Item(If((i + 1) < points.Count, i + 1, 0)))

            If IdenticalAngle(w1, w2) = False Then
                p = p + points.Item(i).X
                q = q + points.Item(i).Y
                n = n + 1
            End If
        Next
        GetPolygonCenter.X = p / n
        GetPolygonCenter.Y = q / n
    End Function

    '領域の中に存在する文字座標を取得するける
    '引数情報:
    '   regionPoints     :領域１の外枠座標の集合
    '   regionChildPoints:領域１の内枠座標の集合
    '戻り値:
    '   領域内に存在する座標
    Public Shared Function GetRegionInTextPoint(ByVal regionPoints As SdoPointCollection, ByVal regionChildPoints() As SdoPointCollection, _
                                                ByVal regionChildPointCount As Integer) As SdoPoint
        ' Picks a label point inside a region with holes. The bounding-box centre is used when
        ' PointInRegion accepts it. Otherwise a vertical line and a horizontal line through that
        ' centre, each spanning the bounding box, are cut against every outline and hole edge. The
        ' midpoint of the longest span between neighbouring crossings that lies inside the region
        ' is returned. If no span midpoint is inside, both lengths stay 0 and the default point
        ' from the vertical search is returned.
        GetRegionInTextPoint = New SdoPoint(0, 0)

        '外接矩形の中心座標が領域内ならその座標を戻す
        Dim rectReg As SdoRectRegion = regionPoints.GetRectRegion
        Dim pointC As SdoPoint = rectReg.Center
        If PointInRegion(regionPoints, regionChildPoints, regionChildPointCount, pointC) Then
            Return pointC
        End If

        'Ｘ、Ｙ軸に対し、ラインを引き、そのラインが領域を横断する座標を取得する
        Dim pointsX As New SdoPointCollection
        Dim pointsY As New SdoPointCollection
        Dim linePoint1 As SdoPoint = New SdoPoint(pointC.X, rectReg.Y1)
        Dim linePoint2 As SdoPoint = New SdoPoint(pointC.X, rectReg.Y2)
        Dim linePoint3 As SdoPoint = New SdoPoint(rectReg.X1, pointC.Y)
        Dim linePoint4 As SdoPoint = New SdoPoint(rectReg.X2, pointC.Y)
        ' Each edge runs from the previous vertex to the current one, with index 0 paired with the
        ' last vertex, so the closing edge is included. Crossings with the vertical line go to
        ' pointsX and crossings with the horizontal line go to pointsY. A crossing already listed,
        ' such as one reached through two edges that share a vertex, is not added again.
        For i As Integer = 0 To regionPoints.Count - 1
            Dim linePointA1 As SdoPoint = regionPoints.Item(If(i - 1 < 0, regionPoints.Count - 1, i - 1))
            Dim linePointA2 As SdoPoint = regionPoints.Item(i)
            Dim intersectPoint As New SdoPoint
            If GetLineIntersectPoint(linePointA1, linePointA2, linePoint1, linePoint2, intersectPoint) Then
                If pointsX.Contains(intersectPoint, True) = False Then
                    pointsX.Add(intersectPoint)
                End If
            End If
            If GetLineIntersectPoint(linePointA1, linePointA2, linePoint3, linePoint4, intersectPoint) Then
                If pointsY.Contains(intersectPoint, True) = False Then
                    pointsY.Add(intersectPoint)
                End If
            End If
        Next

        ' Hole edges are cut the same way, so spans are bounded by holes as well as by the
        ' outline.
        For i As Integer = 0 To regionChildPointCount - 1
            For j As Integer = 0 To regionChildPoints(i).Count - 1
                Dim linePointA1 As SdoPoint = regionChildPoints(i).Item(If(j - 1 < 0, regionChildPoints(i).Count - 1, j - 1))
                Dim linePointA2 As SdoPoint = regionChildPoints(i).Item(j)
                Dim intersectPoint As New SdoPoint
                If GetLineIntersectPoint(linePointA1, linePointA2, linePoint1, linePoint2, intersectPoint) Then
                    If pointsX.Contains(intersectPoint, True) = False Then
                        pointsX.Add(intersectPoint)
                    End If
                End If
                If GetLineIntersectPoint(linePointA1, linePointA2, linePoint3, linePoint4, intersectPoint) Then
                    If pointsY.Contains(intersectPoint, True) = False Then
                        pointsY.Add(intersectPoint)
                    End If
                End If
            Next
        Next

        'X軸線分上に存在する座標を取得
        pointsX.Sort()
        ' After sorting, neighbouring entries are treated as the two ends of one span; spans
        ' between non-adjacent crossings are never considered.
        pointsY.Sort()

        '各座標間の中心点座標を取得する。領域内の座標が存在し、領域が横断する長さの一番長い座標を求め、その座標を戻す
        Dim pointsXText As SdoPoint = New SdoPoint
        Dim pointsXLen As Double = 0
        ' Walks the vertical crossings from the end of the list backwards, pairing each with its
        ' predecessor; the horizontal loop below walks forward. Coincident neighbours are skipped
        ' because their span is empty. The midpoint is rounded before the region test, so the
        ' returned point is the rounded one.
        For i As Integer = pointsX.Count - 1 To 1 Step -1
            Dim linePointA1 As SdoPoint = pointsX.Item(i)
            Dim linePointA2 As SdoPoint = pointsX.Item(i - 1)
            If linePointA1.Identical(linePointA2) = False Then
                Dim midPoint As SdoPoint = GetMiddlePoint(linePointA1, linePointA2)
                Dim midPointR As SdoPoint = SdoPoint.GetRoundPoint(midPoint)
                If PointInRegion(regionPoints, regionChildPoints, regionChildPointCount, midPointR) Then
                    ' Lengths are rounded too, so a later span equal to the best one after
                    ' rounding does not replace it; only a strictly longer span wins.
                    Dim len As Double = SdoPoint.GetRoundPointValue(GetPointDistance(linePointA1, linePointA2))
                    If len > pointsXLen Then
                        pointsXText = midPointR
                        pointsXLen = len
                    End If
                End If
            End If
        Next

        'Y軸線分上に存在する座標を取得
        Dim pointsYText As SdoPoint = New SdoPoint
        Dim pointsYLen As Double = 0
        For i As Integer = 0 To pointsY.Count - 2
            Dim linePointA1 As SdoPoint = pointsY.Item(i)
            Dim linePointA2 As SdoPoint = pointsY.Item(i + 1)
            If linePointA1.Identical(linePointA2) = False Then
                Dim midPoint As SdoPoint = GetMiddlePoint(linePointA1, linePointA2)
                Dim midPointR As SdoPoint = SdoPoint.GetRoundPoint(midPoint)
                If PointInRegion(regionPoints, regionChildPoints, regionChildPointCount, midPointR) Then
                    Dim len As Double = SdoPoint.GetRoundPointValue(GetPointDistance(linePointA1, linePointA2))
                    If len > pointsYLen Then
                        pointsYText = midPointR
                        pointsYLen = len
                    End If
                End If
            End If
        Next

        ' Ties between the longest vertical span and the longest horizontal span go to the
        ' vertical one.
        If pointsXLen >= pointsYLen Then Return pointsXText
        Return pointsYText
    End Function

    '座標が多角形の中に存在するかチェックする
    '引数情報:
    '   points  :多角形を構成する座標情報
    '   point   :チェックする座標情報
    '戻り値:
    '   True:多角形の中に存在する座標
    Public Shared Function PointInPolygon(ByVal polygonPoints As SdoPointCollection, ByRef point As SdoPoint) As Boolean
        Return PointInPolygon(polygonPoints, point.X, point.Y)
    End Function


    'テスト用(過去の関数:Argumentの逆正接関数仕様にしても奇跡点を含む場合に処理が複雑になった)
    Public Shared Function PointInPolygon(ByVal polygonPoints As SdoPointCollection, ByVal x As Double, ByVal y As Double) As Boolean

        ' Counts a winding number along a ray toward +X. Points on an edge or a vertex count as
        ' inside and are caught first through the polygon's SdoLine list. Each edge from adjust to
        ' adjust2 that crosses the point's level adds +1 when its start is below the point and -1
        ' when its start is above. The crossing must lie at or to the right of the point. A
        ' nonzero total means inside, so both vertex orders work. The polygon needs at least one
        ' vertex, because the last vertex starts the first edge.
        Dim pt As New SdoPoint(x, y)

        '多角形の頂点と座標が一致する場合、もしくは線分上に存在する座標の場合true
        Dim state As Integer = 0
        For Each line As SdoLine In polygonPoints.ToPolygonLineList
            If line.PointOnLine(pt) Then
                state = -1
                Exit For
            End If
        Next
        If state = 0 Then

            '基準ポイント１を選択
            Dim adjust As SdoPoint = polygonPoints.Item(polygonPoints.Count - 1)

            'X軸に対して移動してきたか
            Dim blnXAdjustPositive As Boolean = (x <= adjust.X OrElse SdoPoint.IdenticalPointValue(x, adjust.X))

            'Y軸に対して移動してきたか
            Dim blnYAdjustPositive As Boolean = (y <= adjust.Y OrElse SdoPoint.IdenticalPointValue(y, adjust.Y))

            'ポイント２
            For i As Integer = 0 To polygonPoints.Count - 1
                ' The flags record whether a vertex is at or right of the point and at or above
                ' it; equality counts as right or above. An edge ending exactly at the point's
                ' level and the next edge leaving from there are therefore not both counted.
                ' Rising from below to the level and then falling back below yields +1 then -1, so
                ' a touch cancels out.
                Dim adjust2 As SdoPoint = polygonPoints.Item(i)

                'ポイント２と座標が一致する場合、もしくは線分上に存在する場合
                If PointOnLine(pt, adjust, adjust2) Then
                    state = 1
                    Exit For
                End If

                '辺の進行方向を求める
                Dim blnX2AdjustPositive As Boolean = (x <= adjust2.X OrElse SdoPoint.IdenticalPointValue(x, adjust2.X))
                Dim blnY2AdjustPositive As Boolean = (y <= adjust2.Y OrElse SdoPoint.IdenticalPointValue(y, adjust2.Y))

                '座標はX軸線上に存在しているか
                If blnYAdjustPositive <> blnY2AdjustPositive Then

                    ' When both ends are right of the point, the edge crosses the ray with no
                    ' interpolation needed; when both are left, the crossing is left of the point
                    ' and ignored. Example: unit square (0,0),(1,0),(1,1),(0,1) and point
                    ' (0.5,0.5). Only edge (1,0)-(1,1) is right of the point and crosses its
                    ' level. It rises from below, so the total is +1 and the point is inside.
                    If blnXAdjustPositive = blnX2AdjustPositive Then

                        'X軸の正の場所に存在している場合
                        If blnXAdjustPositive Then
                            state = state + If(blnYAdjustPositive, -1, 1)
                        End If
                    Else

                        '交点情報を求める
                        Dim intersectX As Double = adjust.X + (adjust2.X - adjust.X) * (y - adjust.Y) / (adjust2.Y - adjust.Y)

                        'X軸の正の場合、交点に対し存在している場合
                        If x <= intersectX OrElse SdoPoint.IdenticalPointValue(x, intersectX) Then
                            ' When the ends are on both sides, the edge's X at the point's Y is
                            ' interpolated, and the edge counts only when the point is left of
                            ' that X or at it.
                            state = state + If(blnYAdjustPositive, -1, 1)
                        End If
                    End If
                End If

                '次の起点情報
                adjust = adjust2
                blnXAdjustPositive = blnX2AdjustPositive
                blnYAdjustPositive = blnY2AdjustPositive

            Next i
        End If

        ' state is -1 or 1 when a boundary check matched; otherwise it is the winding number,
        ' nonzero for inside.
        Return state <> 0
    End Function

    '座標が多角形の中に存在するかチェックする
    '引数情報:
    '   points  :多角形を構成する座標情報
    '   x       :チェックするX座標
    '   y       :チェックするY座標
    '戻り値:
    '   True:多角形の中に存在する座標
    '説明:
    '   中心座標より隣接座標と座標を結ぶ線分との角度を全体で加算し360度なら中に存在し
    '   半端な数字なられ外にある。
    '   具体的には、座標と隣接座標を結ぶ線分の角度を対象点に対し、時計回りを正＋
    '   逆時計回りを負－とし時計周りに追加評価し、合計角度を計算し360度比較で
    '   中と外の判断を行う
    Public Shared Function PointInPolygonOld(ByVal polygonPoints As SdoPointCollection, ByVal x As Double, ByVal y As Double) As Boolean

        '閉じている場合、終端座標を切り離す
        Dim count As Integer = polygonPoints.Count
        ' A closing vertex exactly equal to the first is ignored, so it does not form a
        ' zero-length edge.
        If polygonPoints.Item(0).X = polygonPoints.Item(count - 1).X AndAlso _
            polygonPoints.Item(0).Y = polygonPoints.Item(count - 1).Y Then
            count = count - 1
        End If

        '線分上に存在する場合に真
        Dim rx As Double
        ' Boundary pass with exact comparisons. It detects only a point equal to a vertex, or one
        ' lying on a vertical edge whose X equals x exactly. j trails i as the previous vertex,
        ' starting from the last.
        Dim ry As Double
        Dim j As Integer = count - 1
        Dim i As Integer = 0
        Dim rt As Double
        For i = 0 To count - 1
            rx = polygonPoints.Item(i).X
            ry = polygonPoints.Item(i).Y
            '線分の端点と一致する場合
            If rx = x Then
                If polygonPoints.Item(j).X = x Then
                    rt = y
                    If rt >= polygonPoints.Item(i).Y AndAlso rt <= polygonPoints.Item(j).Y OrElse _
                        rt >= polygonPoints.Item(j).Y AndAlso rt <= polygonPoints.Item(i).Y Then
                        Exit For
                    End If
                End If
                If ry = y Then
                    Exit For
                End If
            End If

            j = i
        Next
        ' After a For loop runs to completion, i equals count, so i ≤ count - 1 means Exit For
        ' fired and the point is on the boundary.
        If i <= count - 1 Then Return True

        PointInPolygonOld = False
        j = count - 1
        Dim total As Double = 0
        For i = 0 To count - 1
            ' For every edge, adds the change in SdoMath.Atan2 between the directions from the
            ' point to the edge's two vertices. Each step is wrapped into -π..π. The result is
            ' True when total/π rounds to a nonzero integer, so a total near ±2π counts as inside
            ' and one near 0 as outside.
            Dim w As Double = SdoMath.Atan2(polygonPoints.Item(i).X - x, _
                                   polygonPoints.Item(i).Y - y) _
                                   - SdoMath.Atan2(polygonPoints.Item(j).X - x, _
                                   polygonPoints.Item(j).Y - y)
            If w < -PI Then
                w = w + 2 * PI
            ElseIf w > PI Then
                w = w - 2 * PI
            End If
            total = total + w
            j = i
        Next
        PointInPolygonOld = Round(total / PI) <> 0
    End Function

    '座標が領域内に存在するかチェックする
    '引数情報:
    '   region:領域
    '戻り値:
    '   True:領域内に存在する
    Public Shared Function PointInRegion(ByVal region As SdoRegion, ByRef point As SdoPoint) As Boolean
        Return PointInRegion(region.Points, region.ChildPoints, region.ChildPointCount, point)
    End Function

    '座標が領域内に存在するするかチェックする
    '引数情報:
    '   regionPoints     :対象となる領域座標
    '   regionChildPoints:領域の穴座標
    '   point            :チェックする座標情報
    '戻り値:
    '   True:領域内に存在する
    Public Shared Function PointInRegion(ByVal regionPoints As SdoPointCollection, _
                                         ByVal regionChildPoints() As SdoPointCollection, ByVal regionChildPointCount As Integer, ByRef point As SdoPoint) As Boolean
        ' True when the point is inside the outline and not inside any of the first
        ' regionChildPointCount holes. PointInPolygon counts boundary points as inside, so a point
        ' on a hole's edge is reported as outside the region, while a point on the outline is
        ' inside.
        PointInRegion = False
        If PointInPolygon(regionPoints, point) Then
            PointInRegion = True
            For i As Integer = 0 To regionChildPointCount - 1
                '穴の中にあったなら領域の外
                If PointInPolygon(regionChildPoints(i), point) Then
                    PointInRegion = False
                    Exit For
                End If
            Next
        End If
    End Function

    '線分の集合を結合する(重複する線分は除く)
    '引数情報:
    '   lineList1:線分の集合１
    '   lineList2:線分の集合２
    '戻り値:
    '   結合した線分の集合
    Public Shared Function MergeLineList(ByVal lineList1 As List(Of SdoLine), ByVal lineList2 As List(Of SdoLine)) As List(Of SdoLine)
        ' Returns a new list. When one input is empty, the other is copied as is, without
        ' duplicate filtering. Otherwise all of lineList1 is kept, and a line of lineList2 is
        ' appended only when neither its GetKey1 nor its GetKey2 is among the GetKey1 values
        ' stored so far; this also drops repeats within lineList2.
        Dim lines As New List(Of SdoLine)
        If lineList1.Count = 0 Then
            lines.AddRange(lineList2)
        ElseIf lineList2.Count = 0 Then
            lines.AddRange(lineList1)
        Else
            lines.AddRange(lineList1)
            ' Dictionary.Add throws on a repeated key, so lineList1 must not hold two lines with
            ' the same GetKey1 here.
            Dim keys As New Dictionary(Of String, String)
            For i As Integer = 0 To lineList1.Count - 1
                keys.Add(lineList1(i).GetKey1, Nothing)
            Next
            For j As Integer = 0 To lineList2.Count - 1
                If keys.ContainsKey(lineList2(j).GetKey1) = False AndAlso keys.ContainsKey(lineList2(j).GetKey2) = False Then
                    lines.Add(lineList2(j))
                    keys.Add(lineList2(j).GetKey1, Nothing)
                End If
            Next
        End If
        Return lines
    End Function

    '領域と領域の重なり部分を取得する
    Public Shared Function RegionAnd(ByVal region1 As SdoRegion, ByVal region2 As SdoRegion) As SdoRegion()
        Return RegionAnd(region1, region2, Nothing)
    End Function

    ''' <summary>
    ''' Intersects two regions, each an outline plus holes, into zero or more regions. If one
    ''' outline contains the other, the inner outline is the candidate. Otherwise both outlines'
    ''' segments are merged, split at crossings and traced into counterclockwise loops, and only
    ''' loops whose interior point lies inside both outlines are kept. Holes are gathered from one
    ''' or both regions. The outline loops and holes are then merged and traced again, nested loops
    ''' become holes of their enclosing loop, and regions are built from the result.
    ''' </summary>
    Public Shared Function RegionAnd(ByVal region1 As SdoRegion, ByVal region2 As SdoRegion, ByVal debugPage As SdoPage) As SdoRegion()
        Dim regions As New List(Of SdoRegion)

        '領域が重なっていないなら、重なり領域は存在しない
        If PolygonContactPolygon(region1.Points, region2.Points) Then

            '外枠を求める
            Dim posiPolygons As List(Of SdoPointCollection) = New List(Of SdoPointCollection)

            '内枠を求める
            Dim nagaPolygons As List(Of SdoPointCollection) = New List(Of SdoPointCollection)

            '外枠を求める
            Dim posiLines As List(Of SdoLine)
            Dim posiPointType As Boolean = True

            ' PolygonInPolygon(a, b) tests whether b lies inside a. This branch takes region2's
            ' outline when it sits inside region1's, and the next branch takes region1's outline
            ' when it sits inside region2's.
            If PolygonInPolygon(region1.Points, region2.Points) Then
                '領域２に領域１が内包されているなら、領域１が重なり領域となる
                posiPolygons.Add(region2.Points)

            ElseIf PolygonInPolygon(region2.Points, region1.Points) Then
                '領域１に領域２が内包されているなら、領域２が重なり領域となる
                posiPolygons.Add(region1.Points)

            Else
                '重なりの線分を求める
                posiLines = MergeLineList(region1.Points.ToLineList(True), region2.Points.ToLineList(True))
                ' Splitting at crossings makes every segment end at a junction, which
                ' CreatePolygon needs so it can turn at the right places.
                posiLines = DivideLine(posiLines)

                'デバッグ用
                If debugPage IsNot Nothing Then
                    ' In the crossing case with a debugPage, the layer is looked up by its text
                    ' and created if missing; an existing layer first has its shapes removed, so
                    ' only the latest split segments are drawn. Each segment's rounded ends are
                    ' also printed to the debug output.
                    Dim l As SdoLayer = debugPage.Layers.ItemOfText("デバッグ")
                    If l Is Nothing Then
                        l = debugPage.Layers.Add("デバッグ")
                    Else
                        debugPage.Shapes.RemoveAll(l.Key)
                    End If
                    For Each line As SdoLine In posiLines
                        Dim sp As SdoLineShape = debugPage.Shapes.AddLine(line.P1, line.P2, l.Key)
                        Debug.Print(SdoPoint.GetRoundPoint(line.P1).ToString & ", " & SdoPoint.GetRoundPoint(line.P2).ToString)
                    Next
                End If

                ' Tracing with True keeps only loops of positive area. A loop whose interior point
                ' from GetPolygonInPoint is not inside both outlines belongs to one region only
                ' and is removed. The loop runs backwards so that RemoveAt does not shift entries
                ' not yet visited.
                posiPolygons = SdoTools.CreatePolygon(posiLines, True)
                For i As Integer = posiPolygons.Count - 1 To 0 Step -1
                    Dim point As SdoPoint = GetPolygonInPoint(posiPolygons.Item(i))
                    If PointInPolygon(region1.Points, point) = False OrElse PointInPolygon(region2.Points, point) = False Then
                        posiPolygons.RemoveAt(i)
                    End If
                Next
            End If

            '内枠を求める
            Dim nagaLines As List(Of SdoLine)
            ' With no holes on either side, nothing is added. When only one side has holes, all of
            ' them are taken unchanged, because a hole of either region removes area from the
            ' intersection.
            Dim nagaPointType As Boolean = True

            'いずれの内枠も存在しないなら、断定する
            If region1.ChildPointCount <> 0 OrElse region2.ChildPointCount <> 0 Then

                '自分の領域の内枠がないなら、対象領域の内枠を採用する
                If region1.ChildPointCount = 0 Then

                    '相手側の内枠すべてを追加する
                    For j As Integer = 0 To region2.ChildPointCount - 1
                        nagaPolygons.Add(region2.ChildPoints(j))
                    Next

                    '対象領域の内枠がないなら、自身の領域の内枠を採用する
                ElseIf region2.ChildPointCount = 0 Then

                    '自分の内枠すべてを追加する
                    For j As Integer = 0 To region1.ChildPointCount - 1
                        nagaPolygons.Add(region1.ChildPoints(j))
                    Next

                    '双方とも内枠が存在するなら、内枠同士の重なり部分や、内枠から外枠にはみ出す部分を導く
                Else

                    'テスト取得する
                    Dim intersectChilds1 As List(Of SdoLine) = New List(Of SdoLine)
                    For i As Integer = 0 To region1.ChildPointCount - 1
                        Dim status As Boolean = True
                        For j As Integer = 0 To region2.ChildPointCount - 1
                            ' PolygonInPolygon(hole2, hole1) is True when hole i of region1 lies
                            ' inside hole j of region2; such a hole adds nothing beyond the larger
                            ' one and is left out. The second loop does the mirror test for
                            ' region2's holes.
                            If PolygonInPolygon(region2.ChildPoints(j), region1.ChildPoints(i)) = True Then
                                '自身の内枠が対象領域の内枠を包含しているなら、両方の内枠を除去する
                                status = False
                                Exit For
                            End If
                        Next
                        If status Then
                            intersectChilds1.AddRange(region1.ChildPoints(i).ToLineList(True))
                        End If
                    Next

                    Dim intersectChilds2 As List(Of SdoLine) = New List(Of SdoLine)
                    For j As Integer = 0 To region2.ChildPointCount - 1
                        Dim status As Boolean = True
                        For i As Integer = 0 To region1.ChildPointCount - 1
                            If PolygonInPolygon(region1.ChildPoints(i), region2.ChildPoints(j)) = True Then
                                status = False
                                Exit For
                            End If
                        Next
                        If status Then
                            intersectChilds2.AddRange(region2.ChildPoints(j).ToLineList(True))
                        End If
                    Next

                    '内枠同士の重なり線分を求める
                    nagaLines = MergeLineList(intersectChilds1, intersectChilds2)
                    ' The remaining hole edges are merged, split and traced with False, which
                    ' keeps loops of negative area.
                    nagaLines = DivideLine(nagaLines)

                    nagaPolygons = SdoTools.CreatePolygon(nagaLines, False)
                End If
            End If

            'ここまで、存在する外枠・内枠座標を条件満たす領域・地点座標を把握するために一つの座標の集合ー>線分の集合ー>集合に分類
            '次の処理は、外　線分　集合に内　線分　集合の追加
            Dim isAddNaga As Boolean = True

            ' Outline loops and hole loops are pooled into one segment set and split again, so a
            ' hole crossing an outline cuts it. Tracing with True then yields the bounded loops of
            ' the combined figure.
            Dim allPosiLines As New List(Of SdoLine)
            For Each polygon As SdoPointCollection In posiPolygons
                allPosiLines = MergeLineList(allPosiLines, polygon.ToPolygonLineList)
            Next
            For Each polygon As SdoPointCollection In nagaPolygons
                allPosiLines = MergeLineList(allPosiLines, polygon.ToPolygonLineList)
            Next
            allPosiLines = DivideLine(allPosiLines)

            '外線分を集合にする
            posiPolygons = SdoTools.CreatePolygon(allPosiLines, True)

            '内枠に存在する外枠をチェックする
            nagaPolygons.Clear()

            Dim blnChange As Boolean = True
            ' A loop lying inside another loop is moved to nagaPolygons as a hole. Walking i
            ' downwards keeps the lower, still unvisited indices valid after RemoveAt, and Exit
            ' For stops comparing a loop once it has been moved.
            For i As Integer = posiPolygons.Count - 1 To 0 Step -1
                For j As Integer = 0 To posiPolygons.Count - 1
                    If i <> j AndAlso PolygonInPolygon(posiPolygons(j), posiPolygons.Item(i)) Then
                        '外枠を内枠に扱う
                        nagaPolygons.Add(posiPolygons.Item(i))
                        posiPolygons.RemoveAt(i)
                        Exit For
                    End If
                Next
            Next

            '外枠に重なる内枠を取得する
            For i As Integer = 0 To posiPolygons.Count - 1

                Dim intersectChilds As List(Of SdoPointCollection) = New List(Of SdoPointCollection)
                ' Each remaining outer loop collects the holes it contains. A collected hole is
                ' removed from the pool, so it belongs to the first outer loop that contains it;
                ' holes inside no outer loop are dropped.
                For n As Integer = nagaPolygons.Count - 1 To 0 Step -1
                    If PolygonInPolygon(posiPolygons.Item(i), nagaPolygons.Item(n)) Then
                        intersectChilds.Add(nagaPolygons.Item(n))
                        nagaPolygons.RemoveAt(n)
                    End If
                Next

                regions.Add(New SdoRegion(posiPolygons.Item(i), intersectChilds.ToArray, intersectChilds.Count))
            Next

            '地点が存在しない領域は除去
            For i As Integer = regions.Count - 1 To 0 Step -1
                ' A result without holes is kept only if its interior point lies inside both
                ' original regions, holes included in the test. This removes loops that lie in one
                ' region only or inside a hole.
                If regions.Item(i).ChildPointCount = 0 Then
                    Dim point As SdoPoint = SdoTools.GetPolygonInPoint(regions.Item(i).Points)
                    If SdoTools.PointInRegion(region1, point) = False OrElse SdoTools.PointInRegion(region2, point) = False Then
                        regions.RemoveAt(i)
                    End If
                End If
            Next
        End If

        Return regions.ToArray
    End Function

    '座標の集合を線分の集合に分解する
    Public Shared Function DivideLine(ByVal lineList As List(Of SdoLine)) As List(Of SdoLine)
        ' Splits every segment where other segments cross it. One collection per input line
        ' gathers the crossing points that are not that line's own endpoints; pairs that share an
        ' endpoint or overlap are not intersected. Each line is then emitted as pieces: P1 to the
        ' first point, between successive points, and the last point to P2. An empty input gives
        ' an empty list. Example: (0,0)-(10,0) and (5,-5)-(5,5) become (0,0)-(5,0), (5,0)-(10,0),
        ' (5,-5)-(5,0) and (5,0)-(5,5).
        Dim collections(lineList.Count - 1) As SdoPointCollection
        For i As Integer = 0 To collections.Length - 1
            collections(i) = New SdoPointCollection
        Next

        For i As Integer = 0 To lineList.Count - 2
            Dim line1P1 As SdoPoint = lineList.Item(i).P1
            Dim line1P2 As SdoPoint = lineList.Item(i).P2
            For j As Integer = i + 1 To lineList.Count - 1
                Dim line2P1 As SdoPoint = lineList.Item(j).P1
                Dim line2P2 As SdoPoint = lineList.Item(j).P2

                If LineTipOnLineTip(line1P1, line1P2, line2P1, line2P2) Then Continue For
                If LineOverlap(line1P1, line1P2, line2P1, line2P2) Then Continue For

                '交点が端点と等しくないなら取得
                Dim pt As New SdoPoint
                ' The crossing is stored for both lines, except on a line where it coincides with
                ' one of its own ends, where no cut is needed.
                If GetLineIntersectPoint(line1P1, line1P2, line2P1, line2P2, pt) Then
                    If pt.Identical(line1P1) = False AndAlso pt.Identical(line1P2) = False Then
                        collections(i).Add(pt)
                    End If
                    If pt.Identical(line2P1) = False AndAlso pt.Identical(line2P2) = False Then
                        collections(j).Add(pt)
                    End If
                End If
            Next
        Next

        '並び替え
        For i As Integer = 0 To lineList.Count - 1
            ' The cutting below joins P1 to the first stored point and the last stored point to
            ' P2, so Sort(p), given the line's P1, must order the points from P1 along the line. A
            ' single point needs no sorting.
            Dim p As SdoPoint = lineList(i).P1
            If collections(i).Count < 2 Then Continue For
            collections(i).Sort(p)
        Next

        Dim lines As New List(Of SdoLine)
        ' points holds GetKey1 of each emitted piece. A piece whose GetKey1 or GetKey2 is already
        ' present is skipped, so pieces produced by two overlapping input lines appear once.
        Dim points As New Dictionary(Of String, String)
        For i As Integer = 0 To lineList.Count - 1
            Dim p As SdoPoint = lineList(i).P1
            Dim p2 As SdoPoint = lineList(i).P2

            '交点が存在しないなら、単純に元の線分を追加する
            If collections(i).Count = 0 Then
                Dim line As New SdoLine(p, p2)
                If points.ContainsKey(line.GetKey1) = False AndAlso points.ContainsKey(line.GetKey2) = False Then
                    points.Add(line.GetKey1, Nothing)
                    lines.Add(line)
                End If
            Else
                '初回
                Dim inf As Boolean = True
                Dim line As New SdoLine(p, collections(i).Item(0))
                If points.ContainsKey(line.GetKey1) = False AndAlso points.ContainsKey(line.GetKey2) = False Then
                    points.Add(line.GetKey1, Nothing)
                    lines.Add(line)
                End If
                '初回を除く終点
                Dim loop2 As Boolean = True
                For n As Integer = 0 To collections(i).Count - 2
                    line = New SdoLine(collections(i).Item(n), collections(i).Item(n + 1))

                    If points.ContainsKey(line.GetKey1) = False AndAlso points.ContainsKey(line.GetKey2) = False Then
                        points.Add(line.GetKey1, Nothing)
                        lines.Add(line)
                    End If
                Next
                '終端
                Dim endLine As Boolean = True
                line = New SdoLine(collections(i).Item(collections(i).Count - 1), p2)

                If points.ContainsKey(line.GetKey1) = False AndAlso points.ContainsKey(line.GetKey2) = False Then
                    points.Add(line.GetKey1, Nothing)
                    lines.Add(line)
                End If
            End If
        Next
        Return lines
    End Function

    '線分の集合から可能性のある多角形の集合を作成する
    '引数情報:
    '   positive: True　正方向　　False 負方向
    Public Shared Function CreatePolygon(ByVal lineList As List(Of SdoLine), ByVal positive As Boolean) As List(Of SdoPointCollection)
        ' Traces closed loops from an undirected set of segments. Endpoints are grouped by their
        ' rounded text form, so ends that round alike form one node. Each segment may be walked
        ' once in each direction, and at every node the walk takes the leftmost turn relative to
        ' the way it came. Bounded faces therefore come out counterclockwise with positive area,
        ' and positive selects which area sign is kept. Loops of fewer than three points, dead
        ' ends and walks that reuse a segment are discarded.
        Dim points As New List(Of SdoPointCollection)
        If lineList.Count = 0 Then Return points

        Dim infos As New Dictionary(Of String, List(Of SdoCreatePolygonPointInfo))
        '方向性が整えられていない座標を取得
        Dim blnFirst As Boolean = True
        ' infos maps each node key to the (line index, end) pairs meeting there; end 0 is P1 and
        ' end 1 is P2.
        For i As Integer = 0 To lineList.Count - 1

            Dim blnP1 As Boolean = True
            Dim p1 As SdoPoint = lineList(i).P1
            Dim info1 As New SdoCreatePolygonPointInfo(i, 0)
            Dim key1 As String = p1.ToRoundPoint.ToString
            If infos.ContainsKey(key1) = False Then
                Dim lst As New List(Of SdoCreatePolygonPointInfo)
                lst.Add(info1)
                infos.Add(key1, lst)
            Else
                infos.Item(key1).Add(info1)
            End If

            Dim blnP2 As Boolean = True
            Dim p2 As SdoPoint = lineList(i).P2
            Dim info2 As New SdoCreatePolygonPointInfo(i, 1)
            Dim key2 As String = p2.ToRoundPoint.ToString
            If infos.ContainsKey(key2) = False Then
                Dim lst As New List(Of SdoCreatePolygonPointInfo)
                lst.Add(info2)
                infos.Add(key2, lst)
            Else
                infos.Item(key2).Add(info2)
            End If

        Next

        '方向性を整える
        blnFirst = True

        ' In checks(i), bit 1 marks segment i walked from P1 to P2 and bit 2 marks it walked from
        ' P2 to P1; a value of 3 means both directions are used. The outer loop ends when every
        ' segment has reached 3.
        Dim checks(lineList.Count - 1) As Integer
        Do
            '座標が存在しない場合終了
            Dim lineIndex As Integer = -1
            For i As Integer = 0 To lineList.Count - 1
                If checks(i) < 3 Then
                    lineIndex = i
                    Exit For
                End If
            Next
            If lineIndex < 0 Then Exit Do

            Dim pts As New SdoPointCollection
            Dim currentP As SdoPoint = Nothing
            Dim nextP As SdoPoint = Nothing

            Dim usedKeys As New Dictionary(Of Integer, String)
            Dim infinityErr As Boolean = False

            '初めの座標を取得
            If (checks(lineIndex) And &H1) = 0 Then
                ' The first segment is started in a still unused direction: P1→P2 if bit 1 is
                ' clear, otherwise P2→P1.
                currentP = lineList(lineIndex).P1
                nextP = lineList(lineIndex).P2
                '1をセットする
                checks(lineIndex) = checks(lineIndex) Or &H1
            Else
                currentP = lineList(lineIndex).P2
                nextP = lineList(lineIndex).P1
                '2をセットする
                checks(lineIndex) = checks(lineIndex) Or &H2
            End If
            pts.Add(currentP)
            usedKeys.Add(lineIndex, Nothing)

            Do

                ' lineAngle points from the current node back along the incoming segment;
                ' candidate turns are measured clockwise from it.
                Dim lineAngle As Double = GetLineAngle(nextP, currentP)
                Dim maxRotation As Double = Double.MaxValue
                Dim maxRotationIndex As Integer = -1
                Dim maxPointIndex As Integer = 0
                Dim maxRotationP As SdoPoint = Nothing

                Dim findList As List(Of SdoCreatePolygonPointInfo) = infos.Item(nextP.ToRoundPoint.ToString)

                For index As Integer = 0 To findList.Count - 1
                    Dim ln As Integer = findList.Item(index).LineIndex

                    '初めの処理の場合
                    If lineIndex = ln AndAlso findList.Count <> 1 Then Continue For
                    ' Skips the segment just walked unless it is the only one at the node. Also
                    ' skips a candidate already walked in the direction that leaves from this end,
                    ' which is bit lineP + 1.
                    Dim lineP As Integer = findList.Item(index).LinePointIndex
                    If ((checks(ln) And (lineP + 1))) <> 0 Then Continue For

                    Dim findPoint As SdoPoint = Nothing
                    If lineP = 0 Then
                        findPoint = lineList(ln).P2
                    Else
                        findPoint = lineList(ln).P1
                    End If

                    ' rotation is the back direction minus the candidate direction, rounded by
                    ' RoundAngle and moved into (0, 2π]. The smallest value is the first segment
                    ' met turning clockwise from the back direction, which is the leftmost turn.
                    ' Example: arriving eastward at a node with segments going north, east and
                    ' south, the back direction is π. North gives π/2, east π, and south -π/2 + 2π
                    ' = 3π/2, so north is chosen. A rotation of 0 would lead straight back and is
                    ' excluded.
                    Dim rotation As Double = lineAngle - GetLineAngle(nextP, findPoint)
                    rotation = SdoTools.RoundAngle(rotation)

                    '0度入力禁止
                    If rotation <> 0 Then
                        If rotation <= 0 Then
                            rotation = rotation + SdoMath.Radians(360)
                        End If
                        If rotation < maxRotation Then
                            maxRotation = rotation
                            maxRotationIndex = ln
                            maxPointIndex = lineP
                            maxRotationP = findPoint
                        End If
                    End If
                Next

                ' No candidate means a dead end; the partial walk is then dropped by the lineIndex
                ' check after the loop.
                lineIndex = maxRotationIndex
                If lineIndex < 0 Then
                    'エラーの場合(どこにも移動する座標がない場合)
                    Exit Do
                End If
                checks(lineIndex) = checks(lineIndex) Or (maxPointIndex + 1)

                pts.Add(nextP)
                ' A segment met twice in one walk means the walk is not a simple loop; the walk
                ' still finishes but is marked so that it is not kept.
                If usedKeys.ContainsKey(lineIndex) Then
                    '切り替え情報が存在する場合は別物であるためエラー情報とする
                    infinityErr = True
                Else
                    usedKeys.Add(lineIndex, Nothing)
                End If

                ' The walk closes when the next point is the starting point. That point is not
                ' appended again, so pts lists each vertex once.
                If pts.Item(0).Identical(maxRotationP) Then
                    Exit Do
                End If
                currentP = nextP
                nextP = maxRotationP
            Loop

            '一回転した前提となっているので確認
            If lineIndex >= 0 AndAlso pts.Count >= 3 Then
                ' Only complete walks with at least three vertices and no reused segment are kept,
                ' and only when their area has the sign asked for.
                If infinityErr = False Then
                    Dim area As Double = SdoTools.GetPolygonArea(pts)
                    If (positive AndAlso area > 0) OrElse _
                        (positive = False AndAlso area < 0) Then
                        points.Add(pts)
                    End If
                End If
            End If
        Loop

        Return points
    End Function

    '線分が矩形内に存在するかチェックする(終端座標が矩形内に存在する場合も含む)
    '引数情報:
    '   rect:矩形情報
    '   lp1 :線分の端点
    '   lp2 :線分の端点
    '戻り値:
    '   True:線分が矩形の中にある
    Public Shared Function LineInRect(ByRef rect As SdoRectRegion, ByRef lp1 As SdoPoint, ByRef lp2 As SdoPoint) As Boolean
        Return LineInRect(rect, lp1, lp2, 0)
    End Function

    '線分が矩形内に存在するかチェックする(終端座標が矩形内に存在する場合も含む)
    '引数情報:
    '   rect     :矩形情報
    '   lp1      :線分の端点
    '   lp2      :線分の端点
    '   lineWidth:終端の丸みを含めるために線分の幅を指定する必要がある
    '戻り値:
    '   True:線分が矩形の中にある
    Public Shared Function LineInRect(ByRef rect As SdoRectRegion, ByRef lp1 As SdoPoint, ByRef lp2 As SdoPoint, ByVal lineWidth As Double) As Boolean
        ' With lineWidth 0 the segment is treated as a hairline: it counts when it touches any
        ' rectangle edge or when either end lies inside the rectangle. With a width, the round
        ' ends are tested as circles of radius lineWidth/2, and the body as a rotated rectangle
        ' extending that half-width on both sides.
        LineInRect = False

        If lineWidth = 0 Then

            'ライン線分領域の描画領域からの座標取得
            Dim rp1 As SdoPoint
            Dim rp2 As SdoPoint
            Dim rp3 As SdoPoint
            Dim rp4 As SdoPoint

            rp1.X = rect.X1
            rp1.Y = rect.Y1
            rp2.X = rect.X1
            rp2.Y = rect.Y2
            rp3.X = rect.X2
            rp3.Y = rect.Y2
            rp4.X = rect.X2
            rp4.Y = rect.Y1

            '辺が交差する場合描画
            If LineContactLine(rp1, rp2, lp1, lp2) Then
                LineInRect = True
                Exit Function
            End If
            If LineContactLine(rp2, rp3, lp1, lp2) Then
                LineInRect = True
                Exit Function
            End If
            If LineContactLine(rp3, rp4, lp1, lp2) Then
                LineInRect = True
                Exit Function
            End If
            If LineContactLine(rp4, rp1, lp1, lp2) Then
                LineInRect = True
                Exit Function
            End If

            If PointInRect(rect, lp1.X, lp1.Y) Then
                LineInRect = True
                Exit Function
            End If
            If PointInRect(rect, lp2.X, lp2.Y) Then
                LineInRect = True
                Exit Function
            End If

        Else

            Dim r As Double = lineWidth / 2

            If CircleInRect(rect, lp1, r) Then
                LineInRect = True
                Exit Function
            End If
            If CircleInRect(rect, lp2, r) Then
                LineInRect = True
                Exit Function
            End If

            ' The body's four corners are built in the frame where the segment runs along +X from
            ' lp1, then rotated back. Example: lp1=(0,0), lp2=(10,0) and lineWidth 2 give
            ' (0,-1),(10,-1),(10,1),(0,1).
            Dim rotation As Double = GetLineAngle(lp1, lp2)
            Dim rotationPt2 As SdoPoint = GetRotationPoint(lp2, lp1, -rotation)

            Dim mx As SdoPointCollection = New SdoPointCollection
            mx.Add(GetRotationPoint(New SdoPoint(lp1.X, lp1.Y - r), lp1, rotation))
            mx.Add(GetRotationPoint(New SdoPoint(rotationPt2.X, lp1.Y - r), lp1, rotation))
            mx.Add(GetRotationPoint(New SdoPoint(rotationPt2.X, lp1.Y + r), lp1, rotation))
            mx.Add(GetRotationPoint(New SdoPoint(lp1.X, lp1.Y + r), lp1, rotation))
            If RectInPolygon(mx, rect) Then
                LineInRect = True
                Exit Function
            End If
        End If
    End Function

    '線分を表す領域を取得する ※フェル定数は 0.01を使用する
    '引数情報:
    '   lp1            :線分の端点
    '   lp2            :線分の端点
    '   lineWidth      :線幅
    '   circleDivMinCount:角度の分割数
    '                  分割数が四の累乗数の場合考慮する処理を実装しているため
    '                  四の累乗数を指定することが望ましい。
    '   circleDivMaxLineLength:分割線分の最大長
    '戻り値:
    '   線分を表す領域の座標
    Public Shared Function GetRegionOfLine(ByRef lp1 As SdoPoint, ByRef lp2 As SdoPoint, ByVal lineWidth As Double, _
                              ByVal circleDivMinCount As Integer, ByVal circleDivMaxLineLength As Integer) As SdoPointCollection

        ' Concatenates the rounded cap around lp1, bulging away from lp2, with the cap around lp2,
        ' bulging away from lp1. The first point is repeated at the end, giving a closed outline
        ' with round ends.
        Dim pc As New SdoPointCollection
        pc.AddRange(GetPointsOfLineTip(lp1, lp2, lineWidth, circleDivMinCount, circleDivMaxLineLength))
        pc.AddRange(GetPointsOfLineTip(lp2, lp1, lineWidth, circleDivMinCount, circleDivMaxLineLength))
        pc.Add(pc.Item(0))

        Return pc
    End Function

    '線分の集合を表す領域を取得する
    '処理理論:
    '   各座標で線分を取得し、線分垂直方向にオフセットする。
    '   双方のオフセット数が連続しないポイントに対し、双方繋げて
    '   縦横の交点を含め最小領域となる外枠を取得する。
    '   双方の縦横交点を含め角が出る場合は、延長線分の交差点を含めた座標を
    '   取得する。
    '戻り値:
    '   外枠のレグション
    '使用なフェル定数:
    '   1/100
    '   45
    '   4.98:のこぎり状にならない最大長
    Public Shared Function GetRegionOfLines(ByVal lps1 As SdoPointCollection, ByVal closed As Boolean, _
                                            ByVal lineWidth As Double, ByVal circleDivMinCount As Integer, ByVal circleDivMaxLineLength As Integer) As SdoRegion
        ' Builds the outline of a polyline drawn with lineWidth. Every segment is offset by half
        ' the width to its left and to its right, and neighbouring offsets on each side are joined
        ' at corners. An open polyline's two sides are closed with round caps; a closed polyline's
        ' sides are kept as an outer ring and an inner ring.
        GetRegionOfLines = New SdoRegion

        Dim lps As New SdoPointCollection(lps1)
        lps.Optimize()

        ' Fewer than two points, or no width, give a region made of the points themselves with no
        ' holes.
        If lps.Count < 2 OrElse lineWidth = 0 Then
            Return New SdoRegion(lps, Nothing, 0)
        End If

        Dim lineWidthR As Double = lineWidth / 2
        Dim pointCollections() As SdoPointCollection = {New SdoPointCollection, New SdoPointCollection}

        '終点を始点と同一とするなら終点を追加
        If closed AndAlso lps.Item(0).Identical(lps.Item(lps.Count - 1)) = False Then
            ' When the ends of a closed polyline differ, the first point is appended, so the last
            ' segment back to the start is offset too.
            lps.Add(lps.Item(0))
        End If


        '線分を垂直方向にオフセットする
        For i As Integer = 0 To lps.Count - 2
            Dim lp1 As SdoPoint = lps.Item(i)
            Dim lp2 As SdoPoint = lps.Item(i + 1)
            Dim lineAngle As Double = GetLineAngle(lp1, lp2)
            ' Rotating (x, y ∓ r) about the point by lineAngle ∓ π places collection 0 on the left
            ' of the travel direction and collection 1 on the right. Example: for segment
            ' (0,0)→(10,0) with r = 1, collection 0 gets (0,1),(10,1) and collection 1 gets
            ' (0,-1),(10,-1). Each collection stores two points per segment.
            pointCollections(0).Add(GetRotationPoint(New SdoPoint(lp1.X, lp1.Y - lineWidthR), lp1, lineAngle - PI))
            pointCollections(0).Add(GetRotationPoint(New SdoPoint(lp2.X, lp2.Y - lineWidthR), lp2, lineAngle + PI))
            pointCollections(1).Add(GetRotationPoint(New SdoPoint(lp1.X, lp1.Y + lineWidthR), lp1, lineAngle + PI))
            pointCollections(1).Add(GetRotationPoint(New SdoPoint(lp2.X, lp2.Y + lineWidthR), lp2, lineAngle - PI))
        Next

        For i As Integer = 0 To 1
            '三角を丸めるために、同座標２つを１セットとしてその４つから比較を行う
            For j As Integer = 0 To pointCollections(i).Count - (If(closed, 2, 4)) Step 2
                ' j steps over offset segments two points at a time and pairs each with the next.
                ' For a closed outline the last segment pairs with the first, because lp2Index
                ' wraps to 0. For an open outline the last segment has no successor, which is why
                ' the upper bound stops two points earlier.
                Dim lp1P1 As SdoPoint = pointCollections(i).Item(j + 0)
                Dim lp1P2 As SdoPoint = pointCollections(i).Item(j + 1)
                Dim lp2Index As Integer = If(j + 2 < pointCollections(i).Count, j + 2, 0)
                Dim lp2P1 As SdoPoint = pointCollections(i).Item(lp2Index + 0)
                Dim lp2P2 As SdoPoint = pointCollections(i).Item(lp2Index + 1)

                '１線分上に交点が存在する場合、座標が外にある場合即交点を取る
                Dim pt As New SdoPoint
                ' Offsets that cross, on the inner side of a bend, are both cut back to the
                ' crossing.
                If GetLineIntersectPoint(lp1P1, lp1P2, lp2P1, lp2P2, pt) Then
                    pointCollections(i).Item(j + 1) = pt
                    pointCollections(i).Item(lp2Index) = pt
                Else
                    '２線分交差座標判定
                    Dim lil As New SdoInfinityLine(lp1P1, lp1P2)
                    ' Offsets that do not reach each other, on the outer side of a bend, are
                    ' joined where their infinite lines meet, provided that point lies past the
                    ' end of the first offset, nearer its end than its start.
                    If lil.GetIntersectPoint(lp2P1, lp2P2, pt) Then
                        If GetPointDistance(lp1P2, pt) <= GetPointDistance(lp1P1, pt) Then
                            Dim rotation1 As Double = GetLineAngle(lp1P2, lp1P1)
                            Dim rotation2 As Double = GetLineAngle(lp2P1, lp2P2)
                            ' hp is lineWidth × 4.98 scaled by the cosine of half the difference
                            ' between the two offsets' directions. If the meeting point is within
                            ' hp of the first offset's end, it becomes the shared corner.
                            ' Otherwise the first offset is extended by hp past its end and the
                            ' second by hp before its start, which cuts the corner off between
                            ' those two points.
                            Dim rotation As Double = Abs((rotation1 - rotation2) / 2)
                            Dim hp As Double = Cos(rotation)
                            If hp = 0 Then
                                hp = lineWidth * 4.98
                            Else
                                hp = lineWidth * 4.98 * hp
                            End If
                            Dim ep1 As SdoPoint = GetLineExtend(lp1P1, lp1P2, hp)
                            Dim ep2 As SdoPoint = GetLineExtend(lp2P2, lp2P1, hp)
                            If GetPointDistance(lp1P2, pt) <= GetPointDistance(lp1P2, ep1) Then
                                pointCollections(i).Item(j + 1) = pt
                                pointCollections(i).Item(lp2Index) = pt
                            Else
                                pointCollections(i).Item(j + 1) = ep1
                                pointCollections(i).Item(lp2Index) = ep2
                            End If
                        End If
                    End If
                End If
            Next
        Next

        ' For an open polyline, the outline runs start cap, one side, end cap, the other side
        ' reversed, and back to the first point.
        If closed = False Then
            '外枠の座標と中央座標が同一の時取得する
            Dim pts As New SdoPointCollection
            pts.AddRange(GetPointsOfLineTip(lps.Item(0), lps.Item(1), lineWidth, circleDivMinCount, circleDivMaxLineLength))
            Dim index1 As Integer = 0
            Dim index2 As Integer = 1
            ' If the join from the cap's last point to side 0's first point would cross the join
            ' from the cap's first point to side 1's first point, the sides are swapped so that
            ' the outline does not cross itself.
            If pointCollections(0).Count <> 0 AndAlso pointCollections(1).Count <> 0 Then
                If LineContactLine _
                    (pts.Item(pts.Count - 1), pointCollections(0).Item(0), _
                     pts.Item(0), pointCollections(1).Item(0)) Then
                    index1 = 1
                    index2 = 0
                End If
            End If
            pts.AddRange(pointCollections(index1))
            pts.AddRange(GetPointsOfLineTip(lps.Item(lps.Count - 1), lps.Item(lps.Count - 2), lineWidth, circleDivMinCount, circleDivMaxLineLength))
            For i As Integer = pointCollections(index2).Count - 1 To 0 Step -1
                pts.Add(pointCollections(index2).Item(i))
            Next
            pts.Add(pts.Item(0))
            pts.Optimize()

            Return New SdoRegion(pts, Nothing, 0)
        Else
            pointCollections(0).Optimize()
            pointCollections(1).Optimize()

            '総距離が長い方を外枠として採用
            If pointCollections(0).GetTotalDistance >= pointCollections(1).GetTotalDistance Then
                ' For a closed polyline, the offset ring with the greater total length becomes the
                ' outer boundary and the other becomes the region's single hole.
                GetRegionOfLines.Points.AddRange(pointCollections(0))
                GetRegionOfLines.ChildPointCount = 1
                GetRegionOfLines.ChildPoints = {pointCollections(1)}
            Else
                GetRegionOfLines.Points.AddRange(pointCollections(1))
                GetRegionOfLines.ChildPointCount = 1
                GetRegionOfLines.ChildPoints = {pointCollections(0)}
            End If
        End If
    End Function

    '線分の先端座標を取得する
    '引数情報:
    '   tipPoint:先端部分の座標
    '   anglePoint:角度を求めるための座標
    '   circleDivMinCount:角度の分割数
    '                  分割数が四の累乗数の場合考慮する処理を実装しているため
    '                  四の累乗数を指定することが望ましい。
    '   circleDivMaxLineLength:分割線分の最大長
    Public Shared Function GetPointsOfLineTip(ByRef tipPoint As SdoPoint, ByRef anglePoint As SdoPoint, ByVal lineWidth As Double, _
                                              ByVal circleDivMinCount As Integer, ByVal circleDivMaxLineLength As Integer) As SdoPointCollection
        ' Returns the rounded cap at tipPoint: a half circle of radius lineWidth/2 centred on
        ' tipPoint. It runs from the side at angle a - 90° to the side at a + 90°, where a is the
        ' direction from anglePoint to tipPoint, so the cap bulges away from anglePoint. Example:
        ' tip (10,0), anglePoint (0,0) and width 2 give an arc from (10,-1) through (11,0) to
        ' (10,1). A width of 0 returns just the tip.
        GetPointsOfLineTip = New SdoPointCollection
        If lineWidth = 0 Then
            GetPointsOfLineTip.Add(tipPoint)
        Else
            Dim r As Double = lineWidth / 2
            Dim rt As Double = SdoMath.Radians(90)
            Dim a As Double = GetLineAngle(anglePoint, tipPoint)
            Dim sp As SdoPoint = GetRotationPoint(New SdoPoint(tipPoint.X + r, tipPoint.Y), tipPoint, a - rt)
            Dim ep As SdoPoint = GetRotationPoint(New SdoPoint(tipPoint.X + r, tipPoint.Y), tipPoint, a + rt)
            GetPointsOfLineTip.AddRange _
                (CreateArcPoints(tipPoint, r, sp, ep, circleDivMinCount, circleDivMaxLineLength))
        End If
    End Function

    '角丸での座標を取得する
    '引数情報:
    '   vp1:頂点０
    '   vp2:頂点１
    '   vp3:頂点２
    '   cornerRadius:角丸半径
    '   circleDivMinCount:角度の分割数
    '                  分割数が四の累乗数の場合考慮する処理を実装しているため
    '                  四の累乗数を指定することが望ましい。
    '   circleDivMaxLineLength:分割線分の最大長
    Public Shared Function CreateCircleCornerPoints(ByVal vp1 As SdoPoint, ByVal vp2 As SdoPoint, ByVal vp3 As SdoPoint, ByVal cornerRadius As Double, _
                                                    ByVal circleDivMinCount As Integer, ByVal circleDivMaxLineLength As Integer) As SdoPointCollection
        '頂点１−２頂点２−３の距離を半分にする
        Dim dis As Double = GetPointDistance(vp2.X, vp2.Y, vp1.X, vp1.Y) / 2
        ' Rounds the corner at vp2 between the edges vp2-vp1 and vp2-vp3. dis becomes half of the
        ' shorter edge and is the longest tangent distance allowed, so two rounded corners sharing
        ' an edge each use at most half of it.
        Dim dis2 As Double = GetPointDistance(vp2.X, vp2.Y, vp3.X, vp3.Y) / 2
        '距離が短い方を採用する
        If dis > dis2 Then dis = dis2
        '頂点２を起点に角度を求める
        Dim a1 As Double = GetLineAngle(vp2, vp1)
        Dim a2 As Double = GetLineAngle(vp2, vp3)
        '角度差を計算、優角が求められる場合はさらに計算
        Dim a3 As Double = a1 - a2
        ' a1 - a2 is folded into 0..π, giving the angle between the edges regardless of their
        ' order.
        If a3 < 0 Then a3 = a3 + 2 * PI
        If a3 > PI Then a3 = 2 * PI - a3
        'arcRadius値を求める
        Dim arcRadius As Double = 0
        '角度に対し辺の長さがすくなる時角度補正する
        dis2 = Tan(PI - a3 / 2 - PI / 2) * cornerRadius
        ' dis2 = cornerRadius·tan(π/2 - a3/2) is the distance from the corner to the tangent
        ' points for the requested radius. If that exceeds dis, the radius shrinks to
        ' tan(a3/2)·dis and the tangent points stay at dis; otherwise the requested radius is kept
        ' and the tangent points move to dis2. Example: a right angle with cornerRadius 2 and
        ' edges of 10 keeps radius 2 at distance 2. With edges of 2, dis = 1 and the radius
        ' becomes 1.
        If dis < dis2 Then
            arcRadius = Tan(a3 / 2) * dis
        Else
            arcRadius = cornerRadius
            dis = dis2
        End If

        '座標からの移動量を反映
        '直線座標を移動し、設定した角度と直線の成す座標を求める
        Dim p1 As New SdoPoint(vp2.X + dis, vp2.Y)
        '頂点1,2の角度に対して回転した座標１を求める
        Dim p11 As SdoPoint = GetRotationPoint(p1, vp2, a1)
        '頂点2,3の角度に対して回転した座標１を求める
        Dim p12 As SdoPoint = GetRotationPoint(p1, vp2, a2)

        '頂点1を求める
        a3 = GetLineAngle(p11, vp2)
        ' p11 and p12 are the tangent points on the vp1 edge and the vp3 edge. The arc centre lies
        ' arcRadius from p11, perpendicular to its edge, on one of two sides. The candidate nearer
        ' to p12 is taken, because the centre must also be arcRadius from p12.
        Dim pn0 As SdoPoint = GetRotationPoint(New SdoPoint(p11.X + arcRadius, p11.Y), p11, a3 + PI / 2)
        Dim pn1 As SdoPoint = GetRotationPoint(New SdoPoint(p11.X + arcRadius, p11.Y), p11, a3 - PI / 2)

        'pn0、pn1のどちらが座標p1に近いかチェックし、円弧を求めて戻る
        Dim points As New SdoPointCollection
        ' CreateArcPoints walks with increasing angle from its start point. With centre pn0 the
        ' arc starts at p11; with pn1 it is built from p12 and read backwards. Both branches
        ' therefore output points from p11 to p12.
        If GetPointDistance(pn0.X, pn0.Y, p12.X, p12.Y) <= _
            GetPointDistance(pn1.X, pn1.Y, p12.X, p12.Y) Then
            Dim pts As SdoPointCollection = CreateArcPoints(pn0, arcRadius, p11, p12, circleDivMinCount, circleDivMaxLineLength)
            For i As Integer = 0 To pts.Count - 1
                points.Add(pts.Item(i))
            Next
        Else
            Dim pts As SdoPointCollection = CreateArcPoints(pn1, arcRadius, p12, p11, circleDivMinCount, circleDivMaxLineLength)
            For i As Integer = pts.Count - 1 To 0 Step -1
                points.Add(pts.Item(i))
            Next
        End If
        points.Optimize()
        Return points
    End Function

    '円の周囲座標の集合
    '引数情報:
    '   centerPoint:円のセンター
    '   r          :半径
    '   circleDivMinCount:角度の分割数
    '                  分割数が四の累乗数の場合考慮する処理を実装しているため
    '                  四の累乗数を指定することが望ましい。
    '   circleDivMaxLineLength:分割線分の最大長
    Public Shared Function CreateCirclePoints(ByRef centerPoint As SdoPoint, ByVal r As Double, _
                                              ByVal circleDivMinCount As Integer, ByVal circleDivMaxLineLength As Integer) As SdoPointCollection

        '半径の制限をかける
        If r > SdoConstants.MaxValueRadius Then r = SdoConstants.MaxValueRadius

        '最小分割数の円の円弧の長さの算出
        Dim disCircleMax As Double = 2 * PI * r / circleDivMinCount
        '円弧の長さが最大線分長に対し長い場合
        If disCircleMax > circleDivMaxLineLength Then
            ' Chooses how many points to place. The count stays circleDivMinCount unless that
            ' makes an arc step longer than circleDivMaxLineLength. In that case the count becomes
            ' the circumference divided by circleDivMaxLineLength, rounded, and then raised to the
            ' next 4·2^k. Example: r = 100, min 16, max 10: 2π·100/16 ≈ 39.3 > 10, so 628.3/10
            ' rounds to 63. Then 63/4 = 15.75, log2 ≈ 3.98 rounds up to 4, and the count is 4·16 =
            ' 64. The radius is capped at SdoConstants.MaxValueRadius first.
            circleDivMinCount = CInt(2 * PI * r / circleDivMaxLineLength)

            '二倍数に変換
            circleDivMinCount = 4 * _
                            CInt(2 ^ CInt(Math.Ceiling(Math.Log(circleDivMinCount / 4, 2))))
        End If

        '選択した分割数にて円弧を求める
        CreateCirclePoints = New SdoPointCollection(circleDivMinCount)
        ' Points start at angle 0 on +X and go counterclockwise. Indices count/4, count/2 and
        ' 3·count/4 receive exact axis offsets instead of Cos/Sin results. These match the quarter
        ' turns only when the count is a multiple of 4, which the enlargement step always
        ' produces.
        For i As Integer = 0 To circleDivMinCount - 1
            Dim pt As SdoPoint = New SdoPoint(centerPoint)
            '四の場合、特異点座標を求める
            'NOTE 四方の座標は数式の誤差が出るから座標計算をする意味がない
            Select Case i
                Case 0
                    pt.Offset(r, 0)
                Case circleDivMinCount \ 4 * 1
                    pt.Offset(0, r)
                Case circleDivMinCount \ 4 * 2
                    pt.Offset(-r, 0)
                Case circleDivMinCount \ 4 * 3
                    pt.Offset(0, -r)
                Case Else
                    Dim rotateR As Double = 2 * PI * i / circleDivMinCount
                    pt.Offset(r * Cos(rotateR), r * Sin(rotateR))
            End Select
            CreateCirclePoints.Add(pt)
        Next
    End Function

    '楕円の周囲座標
    '引数情報:
    '   centerPoint:楕円のセンター
    '   rx         :楕円のX半径
    '   ry         :楕円のY半径
    '   circleDivMinCount:角度の分割数
    '                  分割数が四の累乗数の場合考慮する処理を実装しているため
    '                  四の累乗数を指定することが望ましい。
    '   circleDivMaxLineLength:分割線分の最大長
    Public Shared Function CreateEllipsePoints(ByVal centerPoint As SdoPoint, ByVal rx As Double, ByVal ry As Double, _
                                               ByVal circleDivMinCount As Integer, ByVal circleDivMaxLineLength As Integer) As SdoPointCollection

        '半径の制限をかける
        If rx > SdoConstants.MaxValueRadius Then rx = SdoConstants.MaxValueRadius
        ' Applies the count rule of CreateCirclePoints first for rx and then for ry, so the count
        ' also satisfies the larger radius; each check uses a circle's circumference for that
        ' radius as its estimate. Points are then placed at parametric angles, with X scaled by rx
        ' and Y by ry.
        If ry > SdoConstants.MaxValueRadius Then ry = SdoConstants.MaxValueRadius

        '最小分割数の円の円弧の長さの算出
        Dim disCircleMax As Double = 2 * PI * rx / circleDivMinCount
        '円弧の長さが最大線分長に対し長い場合
        If disCircleMax > circleDivMaxLineLength Then
            circleDivMinCount = CInt(2 * PI * rx / circleDivMaxLineLength)

            '二倍数に変換
            circleDivMinCount = 4 * _
                            CInt(2 ^ CInt(Math.Ceiling(Math.Log(circleDivMinCount / 4, 2))))
        End If
        disCircleMax = 2 * PI * ry / circleDivMinCount
        If disCircleMax > circleDivMaxLineLength Then
            circleDivMinCount = CInt(2 * PI * ry / circleDivMaxLineLength)

            '二倍数に変換
            circleDivMinCount = 4 * _
                            CInt(2 ^ CInt(Math.Ceiling(Math.Log(circleDivMinCount / 4, 2))))
        End If

        '選択した分割数にて円弧を求める
        CreateEllipsePoints = New SdoPointCollection(circleDivMinCount)
        For i As Integer = 0 To circleDivMinCount - 1
            Dim pt As SdoPoint = New SdoPoint(centerPoint)
            '四の場合、特異点座標を求める
            'NOTE 四方の座標は数式の誤差が出るから座標計算をする意味がない
            Select Case i
                Case 0
                    pt.Offset(rx, 0)
                Case circleDivMinCount \ 4 * 1
                    pt.Offset(0, ry)
                Case circleDivMinCount \ 4 * 2
                    pt.Offset(-rx, 0)
                Case circleDivMinCount \ 4 * 3
                    pt.Offset(0, -ry)
                Case Else
                    Dim rotateR As Double = 2 * PI * i / circleDivMinCount
                    pt.Offset(rx * Cos(rotateR), ry * Sin(rotateR))
            End Select
            CreateEllipsePoints.Add(pt)
        Next
    End Function

    '楕円の円弧座標を取得する
    '引数情報:
    '   centerPoint:中心座標
    '   rx         :楕円のX半径
    '   ry         :楕円のY半径
    '   startAngle :開始角度
    '   endAngle   :終了角度
    '   circleDivMinCount:角度の分割数
    '                  分割数が四の累乗数の場合考慮する処理を実装しているため
    '                  四の累乗数を指定することが望ましい。
    '   circleDivMaxLineLength:分割線分の最大長
    '戻り値:
    '   円弧情報
    Public Shared Function CreateEllipseArcPoints(ByVal centerPoint As SdoPoint, ByVal rx As Double, ByVal ry As Double, _
                                                  ByVal startAngle As Double, ByVal endAngle As Double, _
                                                  ByVal circleDivMinCount As Integer, ByVal circleDivMaxLineLength As Integer) As SdoPointCollection
        ' Radii of 0 or less, or above the maximum, give an empty collection. Otherwise the full
        ' ellipse outline is generated, and the points whose direction from the centre lies
        ' between startAngle and endAngle are kept between exact start and end points. The start
        ' and end points come from GetEllipseArcOnPoint, which uses the parametric angle, while
        ' the points in between are filtered by their GetLineAngle direction.
        CreateEllipseArcPoints = Nothing
        If rx <= 0 OrElse rx > SdoConstants.MaxValueRadius Then Return New SdoPointCollection(0)
        If ry <= 0 OrElse ry > SdoConstants.MaxValueRadius Then Return New SdoPointCollection(0)

        Dim circlePoints As SdoPointCollection = CreateEllipsePoints(centerPoint, rx, ry, circleDivMinCount, circleDivMaxLineLength)
        Dim r As Double = Math.Max(rx, ry)

        '座標を求め、角度が丁度前後する点を取得する
        Dim startPoint As SdoPoint = GetEllipseArcOnPoint(centerPoint, rx, ry, startAngle)
        Dim endPoint As SdoPoint = GetEllipseArcOnPoint(centerPoint, rx, ry, endAngle)

        CreateEllipseArcPoints = New SdoPointCollection(circlePoints.Count \ 4) '値はキャパシティであるため、四角の円弧の場合で確保する
        Dim startIndex As Integer = 0
        ' Finds where to begin: the first outline point whose direction exceeds startAngle, or the
        ' point after one identical to the start point (wrapping to 0), so the start point is not
        ' listed twice. If no point qualifies, startIndex stays 0.
        For i As Integer = 0 To circlePoints.Count - 1
            Dim a As Double = GetLineAngle(centerPoint, circlePoints.Item(i))

            '開始座標と一致する座標の場合、次のポイントから処理を開始する
            If startPoint.Identical(circlePoints.Item(i)) Then
                startIndex = i + 1
                If startIndex >= circlePoints.Count Then startIndex = 0
                Exit For
            End If
            '超える角度を示す座標を取得した場合その座標は最適な座標であるため処理に追加する
            If a > startAngle Then
                startIndex = i
                Exit For
            End If
        Next
        CreateEllipseArcPoints.Add(startPoint)

        ' Walks forward with wrap-around and stops at the end point, at the first point outside
        ' the angle range, or after one full turn. When startAngle > endAngle the range wraps
        ' through 0, so points at or above startAngle or at or below endAngle are accepted.
        Dim i2 As Integer = startIndex
        Do
            If endPoint.Identical(circlePoints.Item(i2)) Then Exit Do
            Dim a As Double = GetLineAngle(centerPoint, circlePoints.Item(i2))
            If startAngle <= endAngle Then
                If a >= startAngle AndAlso a <= endAngle Then
                    CreateEllipseArcPoints.Add(circlePoints.Item(i2))
                Else
                    Exit Do
                End If
            Else
                If a >= startAngle OrElse a <= endAngle Then
                    CreateEllipseArcPoints.Add(circlePoints.Item(i2))
                Else
                    Exit Do
                End If
            End If

            i2 = i2 + 1
            If i2 >= circlePoints.Count Then i2 = 0
            If i2 = startIndex Then Exit Do
        Loop

        CreateEllipseArcPoints.Add(endPoint)
    End Function

    ''' <summary>
    ''' Angles within 0.000001 radian of each other count as equal. The difference is taken
    ''' directly, so values near 0 and near 2π are not treated as equal.
    ''' </summary>
    Public Shared Function IdenticalAngle(ByVal angle1 As Double, ByVal angle2 As Double) As Boolean
        Const angleTolerance As Double = 0.000001
        IdenticalAngle = False
        If Math.Abs(angle1 - angle2) <= angleTolerance Then IdenticalAngle = True
    End Function

    ''' <summary>
    ''' Rounds to SdoConstants.EqualAngleDegreesPermitCount decimals with halves away from zero, so
    ''' angles that differ only beyond that precision compare equal afterwards.
    ''' </summary>
    Public Shared Function RoundAngleDegrees(ByVal angleDegrees As Double) As Double
        Return Math.Round(angleDegrees, SdoConstants.EqualAngleDegreesPermitCount, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Same rounding for radians with SdoConstants.EqualAnglePermitCount decimals. CreatePolygon
    ''' relies on it to turn near-zero turns into exactly 0, which it then excludes.
    ''' </summary>
    Public Shared Function RoundAngle(ByVal angle As Double) As Double
        Return Math.Round(angle, SdoConstants.EqualAnglePermitCount, MidpointRounding.AwayFromZero)
    End Function

    '円弧の周囲座標の集合(開始角度円弧開始座標と終端座標から円弧を求める)
    '引数情報:
    '   center      :中心座標
    '   r           :円弧の半径
    '   startAngle  :角度０
    '   endAngle    :角度１
    '   circleDivMinCount:角度の分割数
    '                  分割数が四の累乗数の場合考慮する処理を実装しているため
    '                  四の累乗数を指定することが望ましい。
    '   circleDivMaxLineLength:分割線分の最大長
    Public Shared Function CreateArcPoints(ByVal center As SdoPoint, ByVal r As Double, ByVal startAngle As Double, ByVal _
                                           endAngle As Double, ByVal circleDivMinCount As Integer, ByVal circleDivMaxLineLength As Integer) As SdoPointCollection
        ' Builds an arc by angles on a circle of radius r: the points of the full circle from
        ' CreateCirclePoints that lie between startAngle and endAngle, between exact points from
        ' GetCircleOnPoint. Selection and walking follow the same rules as CreateEllipseArcPoints.
        ' Invalid radii give an empty collection. Example: r = 1 with 8 points, startAngle π/8 and
        ' endAngle 3π/8. The first point past π/8 is the one at π/4; the next, at π/2, is beyond
        ' the end. The result is the start point, (cos π/4, sin π/4), and the end point.
        CreateArcPoints = Nothing
        If r <= 0 OrElse r > SdoConstants.MaxValueRadius Then Return New SdoPointCollection(0)

        Dim points As SdoPointCollection = CreateCirclePoints(center, r, circleDivMinCount, circleDivMaxLineLength)

        '座標を求め、角度が丁度前後する点を取得する
        Dim sp As SdoPoint = GetCircleOnPoint(center, r, startAngle)
        Dim ep As SdoPoint = GetCircleOnPoint(center, r, endAngle)

        CreateArcPoints = New SdoPointCollection(points.Count \ 4)

        Dim n As Integer = 0
        For i As Integer = 0 To points.Count - 1
            Dim a As Double = GetLineAngle(center, points.Item(i))
            If sp.Identical(points.Item(i)) Then
                n = i + 1
                If n >= points.Count Then n = 0
                Exit For
            ElseIf a > startAngle Then
                n = i
                Exit For
            End If

        Next

        CreateArcPoints.Add(sp)
        Dim i2 As Integer = n
        Do
            If ep.Identical(points.Item(i2)) Then Exit Do
            Dim a As Double = GetLineAngle(center, points.Item(i2))
            If startAngle <= endAngle Then
                If a >= startAngle AndAlso a <= endAngle Then
                    CreateArcPoints.Add(points.Item(i2))
                Else
                    Exit Do
                End If
            Else
                If a >= startAngle OrElse a <= endAngle Then
                    CreateArcPoints.Add(points.Item(i2))
                Else
                    Exit Do
                End If
            End If

            i2 = i2 + 1
            If i2 >= points.Count Then i2 = 0
            If i2 = n Then Exit Do
        Loop
        CreateArcPoints.Add(ep)
    End Function

    '円弧の周囲座標の集合(開始角度円弧開始座標と終端座標から円弧を求める)
    '戻り値:
    '   円弧情報
    Public Shared Function CreateArcPoints(ByVal center As SdoPoint, ByVal r As Double, ByVal startPoint As SdoPoint, ByVal _
                                           endPoint As SdoPoint, ByVal circleDivMinCount As Integer, ByVal circleDivMaxLineLength As Integer) As SdoPointCollection
        ' Same walk, but start and end are given as points, and their angles come from
        ' GetLineAngle about center; the points are added as given, not projected onto the circle.
        ' An invalid radius yields just the two points, which is a straight chord.
        CreateArcPoints = Nothing
        If r <= 0 OrElse r > SdoConstants.MaxValueRadius Then
            Dim pc As New SdoPointCollection(2)
            pc.Add(startPoint)
            pc.Add(endPoint)
            Return pc
        End If

        Dim points As SdoPointCollection = CreateCirclePoints(center, r, circleDivMinCount, circleDivMaxLineLength)
        Dim startAngle As Double = GetLineAngle(center, startPoint)
        Dim endAngle As Double = GetLineAngle(center, endPoint)

        CreateArcPoints = New SdoPointCollection(points.Count \ 4)

        Dim n As Integer = 0
        For i As Integer = 0 To points.Count - 1
            Dim a As Double = GetLineAngle(center, points.Item(i))
            If startPoint.Identical(points.Item(i)) Then
                n = i + 1
                If n >= points.Count Then n = 0
                Exit For
            ElseIf a > startAngle Then
                n = i
                Exit For
            End If

        Next

        CreateArcPoints.Add(startPoint)
        Dim i2 As Integer = n
        Do
            If endPoint.Identical(points.Item(i2)) Then Exit Do
            Dim a As Double = GetLineAngle(center, points.Item(i2))
            If startAngle <= endAngle Then
                If a >= startAngle AndAlso a <= endAngle Then
                    CreateArcPoints.Add(points.Item(i2))
                Else
                    Exit Do
                End If
            Else
                If a >= startAngle OrElse a <= endAngle Then
                    CreateArcPoints.Add(points.Item(i2))
                Else
                    Exit Do
                End If
            End If

            i2 = i2 + 1
            If i2 >= points.Count Then i2 = 0
            If i2 = n Then Exit Do
        Loop
        CreateArcPoints.Add(endPoint)
    End Function

    '円が矩形内に存在するかチェックする
    '引数情報:
    '   rect    :矩形情報
    '   center  :円の中心座標
    '   radius  :半径
    '戻り値:
    '   True:円が矩形内に存在する
    Public Shared Function CircleInRect(ByRef rect As SdoRectRegion, ByRef center As SdoPoint, ByVal radius As Double) As Boolean
        '戻り値初期化
        CircleInRect = False

        '円中心座標が矩形の中にあるならば
        If PointInRect(rect, center) Then
            ' This test reports overlap, not containment: a centre inside the rectangle, a
            ' rectangle corner inside the circle, or a diameter crossing an edge each give True.
            CircleInRect = True
            Exit Function
        End If
        'Line4点が円の中にあるか？
        If PointInCircle(center, radius, rect.X1, rect.Y1) Then
            CircleInRect = True
            Exit Function
        End If
        If PointInCircle(center, radius, rect.X2, rect.Y1) Then
            CircleInRect = True
            Exit Function
        End If
        If PointInCircle(center, radius, rect.X2, rect.Y2) Then
            CircleInRect = True
            Exit Function
        End If
        If PointInCircle(center, radius, rect.X1, rect.Y2) Then
            CircleInRect = True
            Exit Function
        End If
        ' The remaining case is a circle reaching into the rectangle through an edge without
        ' covering a corner. The vertical diameter is tested against the Y1 and Y2 edges, and the
        ' horizontal diameter against the X1 and X2 edges. Example: rectangle 0..10 by 0..10 and a
        ' circle at (5,-1) with radius 2: the vertical diameter (5,-3)-(5,1) meets the Y1 edge, so
        ' the result is True.
        Dim ap1 As SdoPoint = New SdoPoint(rect.X1, rect.Y1)
        Dim ap2 As SdoPoint = New SdoPoint(rect.X2, rect.Y1)
        Dim ap3 As SdoPoint = New SdoPoint(rect.X2, rect.Y2)
        Dim ap4 As SdoPoint = New SdoPoint(rect.X1, rect.Y2)
        Dim mx1 As SdoPoint = New SdoPoint(center.X, center.Y - radius)
        Dim mx2 As SdoPoint = New SdoPoint(center.X, center.Y + radius)
        Dim mx3 As SdoPoint = New SdoPoint(center.X - radius, center.Y)
        Dim mx4 As SdoPoint = New SdoPoint(center.X + radius, center.Y)
        '円の軸と矩形の枠が交差する場合, 円は矩形の中にある
        If LineContactLine(ap1, ap2, mx1, mx2) Then
            CircleInRect = True
            Exit Function
        End If
        If LineContactLine(ap4, ap3, mx1, mx2) Then
            CircleInRect = True
            Exit Function
        End If
        If LineContactLine(ap1, ap4, mx3, mx4) Then
            CircleInRect = True
            Exit Function
        End If
        If LineContactLine(ap2, ap3, mx3, mx4) Then
            CircleInRect = True
            Exit Function
        End If
    End Function

    '矩形と多角形が重なるかチェックする
    '引数情報:
    '   polygonPoints: 対象となる図形を示す座標情報
    '   rect         : 重なっているかチェックする領域情報
    '戻り値:
    '   True: 重なっている
    Public Shared Function RectInPolygon(ByVal polygonPoints As SdoPointCollection, ByRef rect As SdoRectRegion, _
                                         Optional ByRef status As Integer = 0) As Boolean

        '閉じている場合、終端座標を切り離す
        Dim count As Integer = polygonPoints.Count
        ' A closing vertex exactly equal to the first is dropped, so the wrap-around edge is not a
        ' zero-length duplicate.
        If polygonPoints.Item(0).X = polygonPoints.Item(count - 1).X AndAlso _
            polygonPoints.Item(0).Y = polygonPoints.Item(count - 1).Y Then
            count = count - 1
        End If

        'ポイント集計
        Dim p1 As SdoPoint
        p1.X = rect.X1
        p1.Y = rect.Y1
        Dim p2 As SdoPoint
        p2.X = rect.X2
        p2.Y = rect.Y1
        Dim p3 As SdoPoint
        p3.X = rect.X2
        p3.Y = rect.Y2
        Dim p4 As SdoPoint
        p4.X = rect.X1
        p4.Y = rect.Y2

        Dim i As Integer = 0
        Dim p5 As Integer
        ' Any polygon edge, taken from the previous vertex and wrapping to the last, that touches
        ' any rectangle edge means the shapes meet. The loop then exits early, and the result is
        ' True with status 0.
        Do While i <= count - 1
            p5 = i - 1
            If p5 < 0 Then p5 = count - 1

            '領域との重なり交差点が存在する場合、
            If LineContactLine(polygonPoints.Item(p5), _
                               polygonPoints.Item(i), p1, p2) Then
                '領域を含む可能性が存在するため、終了
                Exit Do
            End If

            If LineContactLine(polygonPoints.Item(p5), _
                               polygonPoints.Item(i), p2, p3) Then
                Exit Do
            End If

            If LineContactLine(polygonPoints.Item(p5), _
                               polygonPoints.Item(i), p3, p4) Then
                Exit Do
            End If

            If LineContactLine(polygonPoints.Item(p5), _
                               polygonPoints.Item(i), p4, p1) Then
                Exit Do
            End If

            i = i + 1
        Loop

        '交差判定
        RectInPolygon = True
        status = 0
        ' No edge contact means the shapes are either apart or one contains the other, so one
        ' sample point decides. If the polygon's first vertex is in the rectangle, status is 2; if
        ' the rectangle's corner (X1,Y1) is in the polygon, status is 1; otherwise the result is
        ' False.
        If i > count - 1 Then

            If PointInRect(rect, polygonPoints.Item(0).X, polygonPoints.Item(0).Y) Then
                '多角形が矩形内に存在
                status = 2
                Exit Function
            End If

            If SdoTools.PointInPolygon(polygonPoints, rect.X1, rect.Y1) Then
                '領域が多角形内にある場合
                status = 1
                Exit Function
            End If
            RectInPolygon = False
            Exit Function
        End If
    End Function

    '矩形が指定の矩形の中にあるかチェックする
    '引数情報:
    '   rect   :対象となる領域情報
    '   srcRect:対象領域
    '戻り値:
    '   True:領域の中にある
    Public Shared Function RectInRect(ByRef rect As SdoRectRegion, ByRef srcRect As SdoRectRegion) As Boolean
        Return RectInRect(rect, srcRect, 0)
    End Function

    '矩形が指定の矩形の中にあるかチェックする
    '引数情報:
    '   rect   :対象となる領域情報
    '   srcRect:対象領域
    '   weight :幅
    '戻り値:
    '   True:領域の中にある
    Public Shared Function RectInRect(ByRef rect As SdoRectRegion, ByRef srcRect As SdoRectRegion, ByVal weight As Single) As Boolean
        ' Returns True when rect touches one of four strips of width weight centred on srcRect's
        ' X1, Y2, X2 and Y1 edges. A rect lying wholly inside srcRect without reaching a strip
        ' gives False. With weight 0 the strips shrink to the edges themselves.
        RectInRect = True
        Dim r As SdoRectRegion = srcRect

        Dim hs As Double = weight / 2
        Dim t As SdoRectRegion
        t.X1 = r.X1 - hs : t.Y1 = r.Y1 - hs
        t.X2 = r.X1 + hs : t.Y2 = r.Y2 + hs
        If RectContactRect(rect, t) Then Exit Function
        t.X1 = r.X1 - hs : t.Y1 = r.Y2 - hs
        t.X2 = r.X2 + hs : t.Y2 = r.Y2 + hs
        If RectContactRect(rect, t) Then Exit Function
        t.X1 = r.X2 - hs : t.Y1 = r.Y1 - hs
        t.X2 = r.X2 + hs : t.Y2 = r.Y2 + hs
        If RectContactRect(rect, t) Then Exit Function
        t.X1 = r.X1 - hs : t.Y1 = r.Y1 - hs
        t.X2 = r.X2 + hs : t.Y2 = r.Y1 + hs
        If RectContactRect(rect, t) Then Exit Function
        RectInRect = False
    End Function

    '多角形が矩形内に存在するかチェックする
    '引数情報:
    '   rect       :対象となる領域情報
    '   pPoints    :対象となる図形を示す座標情報
    '戻り値:
    '   True:多角形が矩形の中にある
    Public Shared Function PolygonInRect(ByRef rect As SdoRectRegion, ByVal pPoints As SdoPointCollection, _
                                         Optional ByRef status As Integer = 0) As Boolean

        '閉じている場合、終端座標を切り離す
        Dim count As Integer = pPoints.Count
        ' Same procedure as RectInPolygon with the shapes' roles named the other way. Edge
        ' contacts come first, then status 2 when the polygon's first vertex is inside the
        ' rectangle and status 1 when the rectangle's corner (X1,Y1) is inside the polygon.
        If pPoints.Item(0).X = pPoints.Item(count - 1).X AndAlso _
            pPoints.Item(0).Y = pPoints.Item(count - 1).Y Then
            count = count - 1
        End If

        'ポイント集計
        Dim p1 As SdoPoint
        p1.X = rect.X1
        p1.Y = rect.Y1
        Dim p2 As SdoPoint
        p2.X = rect.X2
        p2.Y = rect.Y1
        Dim p3 As SdoPoint
        p3.X = rect.X2
        p3.Y = rect.Y2
        Dim p4 As SdoPoint
        p4.X = rect.X1
        p4.Y = rect.Y2

        Dim i As Integer = 0
        Dim p5 As Integer
        Do While i <= count - 1
            p5 = i - 1
            If p5 < 0 Then p5 = count - 1

            '領域との重なり交差点が存在する場合、
            If LineContactLine(pPoints.Item(p5), _
                               pPoints.Item(i), p1, p2) Then
                '領域を含む可能性が存在するため、終了
                Exit Do
            End If

            If LineContactLine(pPoints.Item(p5), _
                               pPoints.Item(i), p2, p3) Then
                Exit Do
            End If

            If LineContactLine(pPoints.Item(p5), _
                               pPoints.Item(i), p3, p4) Then
                Exit Do
            End If

            If LineContactLine(pPoints.Item(p5), _
                               pPoints.Item(i), p4, p1) Then
                Exit Do
            End If

            i = i + 1
        Loop

        '交差判定
        PolygonInRect = True
        status = 0
        If i > count - 1 Then

            If PointInRect(rect, pPoints.Item(0).X, pPoints.Item(0).Y) Then
                '多角形が矩形内に存在
                status = 2
                Exit Function
            End If

            If SdoTools.PointInPolygon(pPoints, rect.X1, rect.Y1) Then
                '領域が多角形内にある場合
                status = 1
                Exit Function
            End If
            PolygonInRect = False
            Exit Function
        End If
    End Function

    '多角形が他の多角形の中に存在するかチェックす
    '引数情報:
    '   polygon1:対象となる多角形２の座標情報
    '   polygon2:対象となる多角形の座標情報
    '戻り値:
    '   True:多角形が他の多角形の中に存在する
    Public Shared Function PolygonInPolygon(ByVal polygon1 As SdoPointCollection, ByVal polygon2 As SdoPointCollection) As Boolean
        ' polygon2 counts as inside polygon1 when its interior point from GetPolygonInPoint and
        ' each of its vertices pass PointInPolygon against polygon1. Vertices on polygon1's
        ' boundary count as inside, so identical polygons give True. Edges are not tested for
        ' crossing.
        PolygonInPolygon = False
        If PointInPolygon(polygon1, GetPolygonInPoint(polygon2)) Then
            PolygonInPolygon = True
            '一部の座標の外に存在する
            For i As Integer = 0 To polygon2.Count - 1
                If PointInPolygon(polygon1, polygon2.Item(i)) = False Then
                    PolygonInPolygon = False
                    Exit For
                End If
            Next
        End If
    End Function

    '多角形が領域の中に存在するかチェックする
    '引数情報:
    '   region   :対象となる領域情報
    '   polygon  :対象となる多角形の座標情報
    '戻り値:
    '   True:多角形が領域の中に存在する
    Public Shared Function PolygonInRegion(ByVal region As SdoRegion, ByVal polygon As SdoPointCollection) As Boolean
        ' A polygon fails only when it lies wholly inside a non-empty hole, or when the outline is
        ' non-empty and does not contain it; a polygon partly overlapping a hole still passes. An
        ' empty outline skips the outline test.
        PolygonInRegion = True
        For i As Integer = 0 To region.ChildPointCount - 1
            Dim pc As SdoPointCollection = region.ChildPoints(i)
            If pc.Count = 0 Then Continue For
            '一部でも重なっている場合
            If PolygonInPolygon(pc, polygon) Then
                PolygonInRegion = False
                Exit Function
            End If
        Next

        '外枠が存在する場合は外枠に内包されているかチェックする
        If region.Points.Count <> 0 Then
            If PolygonInPolygon(region.Points, polygon) = False Then
                PolygonInRegion = False
                Exit Function
            End If
        End If
    End Function

    '矩形が重なっているかチェックする
    '引数情報:
    '   rf1:矩形情報
    '   rf2:矩形情報
    '戻り値:
    '   True:重なっている
    Public Shared Function ContactFillShape(ByRef rf1 As SdoRectRegion, ByRef rf2 As SdoRectRegion) As Boolean
        ContactFillShape = RectContactRect(rf1, rf2)
    End Function

    '多角形が重なっているかチェックする
    '引数情報:
    '   polygon1:対象となる多角形１の座標情報
    '   polygon2:対象となる多角形２の座標情報
    '戻り値:
    '   True:重なっている
    Public Shared Function ContactFillShape(ByVal polygon1 As SdoPointCollection, ByVal polygon2 As SdoPointCollection) As Boolean
        ContactFillShape = PolygonContactPolygon(polygon1, polygon2)
    End Function


    '矩形と矩形が重なっているかチェックする
    '引数情報:
    '   rf1:矩形情報
    '   rf2:矩形情報
    '戻り値:
    '   True:重なっている
    Public Shared Function RectContactRect(ByRef rf1 As SdoRectRegion, ByRef rf2 As SdoRectRegion) As Boolean
        ' Overlap test: a corner of either rectangle inside the other, with PointInRect's margin,
        ' gives True at once.
        If PointInRect(rf1, rf2.X1, rf2.Y1) Then Return True
        If PointInRect(rf1, rf2.X1, rf2.Y2) Then Return True
        If PointInRect(rf1, rf2.X2, rf2.Y2) Then Return True
        If PointInRect(rf1, rf2.X2, rf2.Y1) Then Return True

        If PointInRect(rf2, rf1.X1, rf1.Y1) Then Return True
        If PointInRect(rf2, rf1.X1, rf1.Y2) Then Return True
        If PointInRect(rf2, rf1.X2, rf1.Y2) Then Return True
        If PointInRect(rf2, rf1.X2, rf1.Y1) Then Return True

        ' Rectangles overlapping like a cross have no corner inside each other, so two edge pairs
        ' are also tested: rf1's Y1 edge against rf2's X1 edge, and rf1's X1 edge against rf2's Y1
        ' edge. Example: rf1 spanning X 0..10, Y 4..6 and rf2 spanning X 4..6, Y 0..10 share no
        ' corners, but (0,4)-(10,4) meets (4,0)-(4,10), so the result is True.
        Dim pt1 As SdoPoint
        Dim pt2 As SdoPoint
        pt1.X = rf1.X1
        pt1.Y = rf1.Y1

        Dim pt3 As SdoPoint
        Dim pt4 As SdoPoint
        pt3.X = rf2.X1
        pt3.Y = rf2.Y1

        pt2.X = rf1.X2
        pt2.Y = rf1.Y1
        pt4.X = rf2.X1
        pt4.Y = rf2.Y2
        If LineContactLine(pt1, pt2, pt3, pt4) Then Return True

        pt2.X = rf1.X1
        pt2.Y = rf1.Y2
        pt4.X = rf2.X2
        pt4.Y = rf2.Y1
        If LineContactLine(pt1, pt2, pt3, pt4) Then Return True

        Return False

    End Function

    '多角形と多角形が重なるかチェックする
    '引数情報:
    '   polygon1:対象となる多角形１の座標情報
    '   polygon2:対象となる多角形２の座標情報
    '戻り値:
    '   True:重なっている
    Public Shared Function PolygonContactPolygon(ByVal polygon1 As SdoPointCollection, ByVal polygon2 As SdoPointCollection) As Boolean

        ' Polygons with fewer than three points never touch. A vertex of either polygon inside the
        ' other gives True. Otherwise edges are compared pairwise, but only when the bounding
        ' boxes touch, which skips the nested loop for distant shapes.
        PolygonContactPolygon = False
        If polygon1.Count < 3 OrElse polygon2.Count < 3 Then Exit Function

        For i As Integer = 0 To polygon1.Count - 1
            If PointInPolygon(polygon2, polygon1.Item(i).X, polygon1.Item(i).Y) Then
                PolygonContactPolygon = True
                Exit Function
            End If
        Next
        For i As Integer = 0 To polygon2.Count - 1
            If PointInPolygon(polygon1, polygon2.Item(i).X, polygon2.Item(i).Y) Then
                PolygonContactPolygon = True
                Exit Function
            End If
        Next

        Dim sr1 As SdoRectRegion = polygon1.GetRectRegion
        Dim sr2 As SdoRectRegion = polygon2.GetRectRegion

        If RectContactRect(sr1, sr2) Then

            Dim pt1 As SdoPoint
            Dim pt2 As SdoPoint

            Dim pt3 As SdoPoint
            Dim pt4 As SdoPoint
            For i As Integer = 0 To polygon1.Count - 1
                If i = 0 Then
                    pt1 = polygon1.Item(polygon1.Count - 1)
                Else
                    pt1 = polygon1.Item(i - 1)
                End If
                pt2 = polygon1.Item(i)
                For j As Integer = 0 To polygon2.Count - 1
                    If j = 0 Then
                        pt3 = polygon2.Item(polygon2.Count - 1)
                    Else
                        pt3 = polygon2.Item(j - 1)
                    End If
                    pt4 = polygon2.Item(j)
                    If LineContactLine(pt1, pt2, pt3, pt4) Then
                        PolygonContactPolygon = True
                        ' Setting i to its last value before Exit For makes the outer For end too,
                        ' because it then increments i past the bound.
                        i = polygon1.Count - 1
                        Exit For
                    End If
                Next
            Next
        End If
    End Function

    '多角形と線分が交差するかチェックする
    '引数情報:
    '   polygon:対象となる多角形の座標情報
    '   lp1    :線分情報
    '   lp2    :線分情報
    '戻り値:
    '   True:交差する
    Public Shared Function PolygonContactLine(ByVal polygon As SdoPointCollection, ByVal lp1 As SdoPoint, ByVal lp2 As SdoPoint) As Boolean
        ' True when either end lies in the polygon, boundary included, or when the segment touches
        ' an edge; fewer than three points give False.
        PolygonContactLine = False

        If polygon.Count < 3 Then Exit Function

        If PointInPolygon(polygon, lp1) Then Return True
        If PointInPolygon(polygon, lp2) Then Return True

        Dim pt1 As SdoPoint
        Dim pt2 As SdoPoint
        For i As Integer = 0 To polygon.Count - 1
            If i = 0 Then
                pt1 = polygon.Item(polygon.Count - 1)
            Else
                pt1 = polygon.Item(i - 1)
            End If
            pt2 = polygon.Item(i)
            If LineContactLine(pt1, pt2, lp1, lp2) Then
                PolygonContactLine = True
                Exit Function
            End If
        Next
    End Function

    '2つの直線が交差するかチェックする
    '引数情報:
    '   p1:始点
    '   p2:終端点
    '   p3:始点
    '   p4:終端点
    Public Shared Function LineContactLine(ByRef l1p1 As SdoPoint, ByRef l1p2 As SdoPoint, ByRef l2p1 As SdoPoint, ByRef l2p2 As SdoPoint) As Boolean

        ' Uses the rotation approach of GetLineIntersectPoint without computing the point, and
        ' shared endpoints count as contact. A collinear segment 2 counts when one of its ends
        ' lies in segment 1's X range. Otherwise segment 2 must not lie wholly on one side of the
        ' line, and its crossing X must fall within segment 1, all with
        ' SdoConstants.EqualPointPermitRange tolerance.
        Dim w As Double
        Dim k As SdoPoint
        Dim h As SdoPoint
        Dim f As SdoPoint
        Dim u As Double
        Dim t As Double
        Dim s As Double
        Dim v As Double

        '端点ー端点は交差とする
        LineContactLine = True
        If l1p1.Identical(l2p1) Then Exit Function
        If l1p1.Identical(l2p2) Then Exit Function
        If l1p2.Identical(l2p1) Then Exit Function
        If l1p2.Identical(l2p2) Then Exit Function

        '線分Aの端点と線分Bを、線分Aの端点１（起点）中心に角度分回転する
        w = GetLineAngle(l1p1, l1p2)
        k = GetRotationPoint(l1p2, l1p1, -w)
        h = GetRotationPoint(l2p1, l1p1, -w)
        f = GetRotationPoint(l2p2, l1p1, -w)

        LineContactLine = False
        If SdoPoint.IdenticalPointValue(f.Y, h.Y) Then
            If SdoPoint.IdenticalPointValue(h.Y, l1p1.Y) Then
                If h.X >= l1p1.X - SdoConstants.EqualPointPermitRange AndAlso h.X <= k.X + SdoConstants.EqualPointPermitRange Then
                    LineContactLine = True
                ElseIf f.X >= l1p1.X - SdoConstants.EqualPointPermitRange AndAlso f.X <= k.X + SdoConstants.EqualPointPermitRange Then
                    LineContactLine = True
                    Exit Function
                End If
            End If
        Else
            If h.Y >= l1p1.Y - SdoConstants.EqualPointPermitRange OrElse f.Y >= l1p1.Y - SdoConstants.EqualPointPermitRange Then
                If h.Y <= l1p1.Y + SdoConstants.EqualPointPermitRange OrElse f.Y <= l1p1.Y + SdoConstants.EqualPointPermitRange Then
                    If SdoPoint.IdenticalPointValue(h.X, f.X) Then
                        u = h.X
                    Else
                        If SdoPoint.IdenticalPointValue(h.Y, l1p1.Y) Then
                            t = 0
                        Else
                            t = h.Y - l1p1.Y
                        End If
                        If SdoPoint.IdenticalPointValue(f.X, h.X) Then
                            s = 0
                        Else
                            s = f.X - h.X
                        End If
                        v = t * s
                        If SdoPoint.IdenticalPointValue(h.X, v) Then
                            u = 0
                        Else
                            u = h.X - v / (f.Y - h.Y)
                        End If
                    End If
                    If u >= l1p1.X - SdoConstants.EqualPointPermitRange Then
                        If u <= k.X + SdoConstants.EqualPointPermitRange Then
                            LineContactLine = True
                        End If
                    End If
                End If
            End If
        End If
    End Function

    'CCW
    'From:An introduction to CG
    '指定する2線分が交わるかを判定する
    '引数情報:
    '   p1:線分1の座標１
    '   p2:線分1の座標２
    '   p3:線分2の座標２
    '戻り値:
    '    0:境界線上である(直線上に交差点が存在する)
    '    1:反時計回りである
    '   -1:時計回りである
    Public Shared Function CCW(ByRef p1 As SdoPoint, ByRef p2 As SdoPoint, ByRef p3 As SdoPoint) As Integer
        ' Orientation of p3 relative to the direction p1→p2, from the cross product ax·by - ay·bx,
        ' with coordinate differences inside the point tolerance set to 0. A positive product
        ' returns 1 (counterclockwise with Y up) and a negative one -1. For collinear points, p3
        ' behind p1 gives -1, p3 beyond p2 gives 1, and p3 between them or at p2 gives 0. Example
        ' with p1=(0,0), p2=(2,0): (1,1) gives 1, (-1,0) gives -1, (3,0) gives 1 and (1,0) gives
        ' 0.
        CCW = 0

        'ACAD上座標は∞に広がっているため、グローバル座標の場合無限ポイント軸が存在する
        '値は上下する可能性があるから値を取得するよりも値の等価性検証で作業する
        Dim ax As Double = 0
        Dim ay As Double = 0
        Dim bx As Double = 0
        Dim by As Double = 0
        Dim axby As Double = 0
        Dim aybx As Double = 0

        If SdoPoint.IdenticalPointValue(p2.X, p1.X) = False Then ax = p2.X - p1.X               '0は取得しない
        If SdoPoint.IdenticalPointValue(p2.Y, p1.Y) = False Then ay = p2.Y - p1.Y               '0は取得しない
        If SdoPoint.IdenticalPointValue(p3.X, p1.X) = False Then bx = p3.X - p1.X               '0は取得しない
        If SdoPoint.IdenticalPointValue(p3.Y, p1.Y) = False Then by = p3.Y - p1.Y               '0は取得しない
        axby = ax * by
        aybx = ay * bx
        ' The two products are compared with IdenticalPointValue, so nearly collinear points fall
        ' into the collinear branch.
        If SdoPoint.IdenticalPointValue(axby, aybx) Then
            If ax * bx < 0 Then
                CCW = -1
            ElseIf ay * by < 0 Then
                CCW = -1
            ElseIf ax ^ 2 + ay ^ 2 < bx ^ 2 + by ^ 2 Then
                CCW = 1
            Else
                CCW = 0
            End If
        ElseIf axby > aybx Then
            CCW = 1
        Else
            CCW = -1
        End If
    End Function

    '線分と円の交点の数を取得する
    '引数情報:
    '   lpt1：直線の始点
    '   lpt2：直線の終端
    '   cpt ：円の中心
    '   R   :円の半径
    '戻り値:
    '   円内に存在する交点の数
    Public Shared Function GetLineConnectCircle(ByRef lpt1 As SdoPoint, ByRef lpt2 As SdoPoint, _
                                         ByRef cpt As SdoPoint, ByRef R As Double) As Integer
        Dim A As Double
        Dim B As Double
        Dim C As Double

        Dim dm1 As Double
        Dim dm2 As Double
        Dim dm3 As Double
        Dim dm4 As Double
        Dim dm5 As Double
        Dim dm6 As Double
        Dim dm7 As Double
        Dim dm8 As Double
        Dim dm9 As Double
        Dim dm10 As Double
        Dim dm11 As Double
        Dim dm12 As Double
        Dim dm13 As Double
        Dim dm14 As Double

        Dim MCPT(1) As SdoPoint
        Dim n As Integer

        ' Intersects the infinite line through lpt1 and lpt2 with the circle and counts the
        ' resulting points lying within R of cpt. The line is normalised as A·x + B·y + C = 0.
        ' (dm3, dm4) is the foot of the perpendicular from the origin and (dm5, dm6) is the unit
        ' direction (B, -A). dm12 is the centre's signed offset from the line, and dm1 = R²·dm9 -
        ' dm12² decides between none, one and two points. The points are not compared with the
        ' segment's ends.
        n = 0
        If LineConnectCirclelnprm(lpt1, lpt2, A, B, C) = False Then
            Return n
        End If

        ' Example: line (-5,0)-(5,0) with centre (0,3) and R 5 gives A = 0, B = 1, C = 0, dm12 = 3
        ' and dm1 = 25 - 9 = 16, with dm13 = 0. The points lie at ∓4 along the direction, at
        ' (-4,0) and (4,0), and the count is 2.
        dm1 = 1 / (A * A + B * B)
        dm2 = -C * dm1
        dm3 = A * dm2
        dm4 = B * dm2
        dm1 = Math.Sqrt(dm1)
        dm5 = B * dm1
        dm6 = -A * dm1
        dm7 = dm5 * dm5
        dm8 = dm6 * dm6
        dm9 = dm7 + dm8
        If dm9 < 0.000000000000001 Then
            Return n
        End If
        dm10 = cpt.X - dm3
        dm11 = cpt.Y - dm4
        dm12 = dm5 * dm11 - dm6 * dm10
        dm1 = R * R * dm9 - dm12 * dm12

        If dm1 < -0.000000000000001 Then
            Return n
        End If

        dm13 = dm5 * dm10 + dm6 * dm11

        '円と垂線は一点で交わる
        If dm1 < 0.000000000000001 Then
            dm14 = dm13 / dm9
            MCPT(0).X = dm3 + dm5 * dm14
            MCPT(0).Y = dm4 + dm6 * dm14
            n = 1
        Else
            '円と垂線は2点で交わる => 円と線分は2点で交わる
            dm1 = Math.Sqrt(dm1)
            dm7 = 1 / dm9
            dm8 = (dm13 - dm1) * dm7
            dm14 = (dm13 + dm1) * dm7
            MCPT(0).X = dm3 + dm5 * dm8
            MCPT(0).Y = dm4 + dm6 * dm8
            MCPT(1).X = dm3 + dm5 * dm14
            MCPT(1).Y = dm4 + dm6 * dm14
            n = 2
        End If

        ' The computed points lie on the circle up to rounding; this distance check can still drop
        ' one whose computed distance ends up slightly above R.
        Dim count As Integer = 0
        For i As Integer = 0 To n - 1
            If GetPointDistance(MCPT(i).X, MCPT(i).Y, cpt.X, cpt.Y) <= R Then
                count = count + 1
            End If
        Next
        Return count

    End Function


    '線分の係数を取得する
    Private Shared Function LineConnectCirclelnprm(ByRef pt1 As SdoPoint, ByRef pt2 As SdoPoint, _
                                             ByRef a As Double, ByRef b As Double, ByRef c As Double) As Boolean
        ' Produces unit-normal line coefficients, (a, b) = (-dy, dx)/length and c = (x1·y2 -
        ' x2·y1)/length, so a·x + b·y + c = 0 at both points. Returns False and leaves a, b and c
        ' unchanged when the squared length is below 10⁻¹⁵.
        Dim dm1 As Double
        Dim dm2 As Double
        Dim dm3 As Double
        Dim dm4 As Double

        dm1 = pt2.X - pt1.X
        dm2 = pt2.Y - pt1.Y
        dm3 = dm1 ^ 2 + dm2 ^ 2
        If dm3 < 0.000000000000001 Then
            Return False
        End If

        dm4 = 1 / Math.Sqrt(dm3)
        a = -dm2 * dm4
        b = dm1 * dm4
        c = (pt1.X * pt2.Y - pt2.X * pt1.Y) * dm4
        Return True
    End Function

    '線分の外接矩形を取得する
    '引数情報:
    '   point1:線分の二端点
    '   point2:線分の二端点
    '戻り値:
    '   外接矩形
    Public Shared Function GetLineRect(ByRef point1 As SdoPoint, ByRef point2 As SdoPoint) As SdoRectRegion
        ' Orders the coordinates so that X1 ≤ X2 and Y1 ≤ Y2, the layout PointInRect expects.
        If point1.X <= point2.X Then
            GetLineRect.X1 = point1.X
            GetLineRect.X2 = point2.X
        Else
            GetLineRect.X2 = point1.X
            GetLineRect.X1 = point2.X
        End If
        If point1.Y <= point2.Y Then
            GetLineRect.Y1 = point1.Y
            GetLineRect.Y2 = point2.Y
        Else
            GetLineRect.Y2 = point1.Y
            GetLineRect.Y1 = point2.Y
        End If
    End Function

    '開始点と終端点から、終端点の先端のある座標を取得する
    '引数情報:
    '   startPoint:開始点
    '   endPoint  :終端点
    '   addLength :追加する長さ
    '戻り値:
    '   endPointから角度に基づいて戻る座標情報
    Public Shared Function GetLineExtend(ByRef startPoint As SdoPoint, ByRef endPoint As SdoPoint, ByVal addLength As Double) As SdoPoint
        ' Returns the point addLength beyond endPoint in the direction startPoint→endPoint, built
        ' by rotating (endPoint.X + addLength, endPoint.Y) about endPoint. Example: (0,0), (3,4)
        ' with addLength 5 gives (6,8). A negative length steps back toward startPoint.
        Dim angle As Double = GetLineAngle(startPoint, endPoint)
        Dim pt As New SdoPoint(endPoint.X + addLength, endPoint.Y)
        pt = GetRotationPoint(pt, endPoint, angle)
        Return pt
    End Function

    '頂点から傾きに対し延長線上の座標との交点を求める
    '引数情報:
    '    fixedPoint    :固定座標
    '    variablePoint :傾きを求める座標
    '    borderLinePoint1:基本線分の端点
    '    borderLinePoint2:基本線分の端点
    '    intersectPoint  :返却値　座標
    '戻り値
    '   True:取得できた
    Public Shared Function GetLineExtendIntersectPoint _
        (ByRef fixedPoint As SdoPoint, ByRef variablePoint As SdoPoint, _
         ByRef borderLinePoint1 As SdoPoint, ByRef borderLinePoint2 As SdoPoint, _
         ByRef intersectPoint As SdoPoint) As Boolean

        ' Finds where the ray from fixedPoint through variablePoint, continued past variablePoint,
        ' meets the border segment. Everything is rotated about fixedPoint so the ray runs along
        ' +X. The border must reach at least variablePoint's X and straddle the ray's Y (rounded
        ' comparisons). A horizontal segment from fixedPoint to the border's largest X is then
        ' intersected with the border, and the result is kept only if it lies beyond
        ' variablePoint. Example: fixed (0,0), variable (2,0) and border (5,-1)-(5,1) give (5,0).
        GetLineExtendIntersectPoint = False
        Dim rotation As Double = GetLineAngle(fixedPoint, variablePoint)
        Dim va As SdoPoint = GetRotationPoint(variablePoint, fixedPoint, -rotation).ToRoundPoint

        Dim ba1 As SdoPoint = _
            SdoTools.GetRotationPoint(borderLinePoint1, fixedPoint, -rotation)
        Dim ba2 As SdoPoint = _
            SdoTools.GetRotationPoint(borderLinePoint2, fixedPoint, -rotation)
        If va.X <= SdoPoint.GetRoundPointValue(Math.Max(ba1.X, ba2.X)) Then
            If va.Y >= SdoPoint.GetRoundPointValue(Math.Min(ba1.Y, ba2.Y)) AndAlso _
                va.Y <= SdoPoint.GetRoundPointValue(Math.Max(ba1.Y, ba2.Y)) Then
                Dim ba As SdoPoint = New SdoPoint(Math.Max(ba1.X, ba2.X), fixedPoint.Y)
                If SdoTools.GetLineIntersectPoint(fixedPoint, ba, ba1, ba2, intersectPoint) Then
                    If SdoPoint.GetRoundPointValue(intersectPoint.X) > va.X Then
                        '回転している
                        intersectPoint = SdoTools.GetRotationPoint(intersectPoint, fixedPoint, rotation)

                        Return True
                    End If
                End If
            End If
        End If

    End Function

    '標線に対して頂点を通る垂線が対象の直線や延長線と接する座標を返す
    '引数情報
    '   l1p1：直線の端点１
    '   l1p2：直線の端点２　※ｌ１ｐ２とに対して垂線を求める
    '   l2p1：直線の端点１　※延長線が対象
    '   l2p2：直線の端点２　※延長線が対象
    '   intersectPoint:返却値　座標
    '戻り値
    '   True:取得できた
    Public Shared Function GetLineVirtualIntersectPoint _
        (ByRef l1p1 As SdoPoint, ByRef l1P2 As SdoPoint, _
         ByRef l2P1 As SdoPoint, ByRef l2P2 As SdoPoint, _
         ByRef intersectPoint As SdoPoint) As Boolean

        ' Intersects the two lines through l1p1-l1P2 and l2P1-l2P2 by building a long segment on
        ' each line. Points at X = ±9999999.9999, at the Y of that line's first point, are rotated
        ' about the first point by the line's angle. GetLineIntersectPoint then decides, so lines
        ' meeting outside these long segments are reported as not meeting.
        GetLineVirtualIntersectPoint = False
        Dim rotation As Double = GetLineAngle(l1p1, l1P2)
        Dim pt1 As SdoPoint = GetRotationPoint _
            (New SdoPoint(-9999999.9999, l1p1.Y), l1p1, rotation)
        Dim pt2 As SdoPoint = GetRotationPoint _
            (New SdoPoint(9999999.9999, l1p1.Y), l1p1, rotation)

        Dim rotation2 As Double = GetLineAngle(l2P1, l2P2)
        Dim pt3 As SdoPoint = GetRotationPoint _
            (New SdoPoint(-9999999.9999, l2P1.Y), l2P1, rotation2)
        Dim pt4 As SdoPoint = GetRotationPoint _
            (New SdoPoint(9999999.9999, l2P1.Y), l2P1, rotation2)

        If SdoTools.GetLineIntersectPoint(pt1, pt2, pt3, pt4, intersectPoint) Then
            GetLineVirtualIntersectPoint = True
        End If
    End Function

    '指定した始点を基準とし、判定点が直角の座標を取得する
    '引数情報:
    '   linePoint1:線分の二端点
    '   linePoint2:線分の二端点
    '   startPoint:基準座標
    '   rightAnglePoint:直角座標
    '戻り値:
    '   True:取得できた
    Public Shared Function GetLineRightAnglePoint(ByRef linePoint1 As SdoPoint, ByRef linePoint2 As SdoPoint, ByRef startPoint As SdoPoint, ByRef rightAnglePoint As SdoPoint) As Boolean
        ' Projects startPoint onto the segment in the rotated frame where the segment runs along
        ' +X from linePoint1. When the projection's X lies within the segment's rounded range, the
        ' foot (pt.X, linePoint1.Y) is passed through Rotation(linePoint1, r) and RoundPoint, and
        ' the result is True. Otherwise rightAnglePoint is left untouched and the result is False.
        GetLineRightAnglePoint = False
        Dim r As Double = GetLineAngle(linePoint1, linePoint2)
        Dim pt2 As SdoPoint = GetRotationPoint(linePoint2, linePoint1, -r)
        Dim pt As SdoPoint = GetRotationPoint(startPoint, linePoint1, -r)
        If pt.X <= SdoPoint.GetRoundPointValue(Math.Max(linePoint1.X, pt2.X)) Then
            If pt.X >= SdoPoint.GetRoundPointValue(Math.Min(linePoint1.X, pt2.X)) Then
                rightAnglePoint.X = pt.X
                rightAnglePoint.Y = linePoint1.Y
                rightAnglePoint.Rotation(linePoint1, r)
                rightAnglePoint.RoundPoint()
                GetLineRightAnglePoint = True
            End If
        End If

    End Function

    '円の外側座標を取得する
    '引数情報:
    '   center:中心座標
    '   radius:半径
    '   angle :角度(ラジアン)
    Public Shared Function GetCircleOnPoint(ByRef center As SdoPoint, ByVal radius As Double, ByVal angle As Double) As SdoPoint
        ' Rotates (radius, 0) about the origin by angle, which gives the circle point relative to
        ' the centre, then applies Offset with center.
        GetCircleOnPoint = GetRotationPoint(New SdoPoint(radius, 0), New SdoPoint(0, 0), angle)
        GetCircleOnPoint.Offset(center)
    End Function

    '楕円の角度に会う外側の座標を求める   
    '引数情報:
    '   center:中心座標
    '   rx    :楕円の半径
    '   ry    :楕円の半径
    '   angle :角度(ラジアン)
    Public Shared Function GetEllipseArcOnPoint(ByVal center As SdoPoint, ByVal rx As Double, ByVal ry As Double, ByVal angle As Double) As SdoPoint
        ' The four quarter angles, matched by exact equality, get axis offsets without Cos/Sin
        ' rounding. Any other angle uses the parametric form (rx·cos, ry·sin), so when rx ≠ ry the
        ' direction from the centre differs from angle except on the axes.
        Dim pt As SdoPoint = New SdoPoint(center)
        Select Case angle
            Case 0, PI * 2
                pt.Offset(rx, 0)
            Case PI / 2
                pt.Offset(0, ry)
            Case PI
                pt.Offset(-rx, 0)
            Case PI * 1.5
                pt.Offset(0, -ry)
            Case Else
                pt.Offset(rx * Cos(angle), ry * Sin(angle))
        End Select
        GetEllipseArcOnPoint = pt
    End Function

    'グレースケールカラーに変換する
    '戻り値:
    '   変換されたカラー
    Public Shared Function ConvGrayScaleColor(ByVal c As Color) As Color
        ' Colours with R = G = B are returned unchanged. Others get a weighted sum of R, G and B,
        ' with weights summing to 1.000001, in all three channels, clamped to 255 and with alpha
        ' kept. Example: (255, 0, 0) gives CInt(76.22) = 76.
        ConvGrayScaleColor = c
        If c.R <> c.G OrElse c.R <> c.B Then
            Dim cr As Integer = CInt(c.R * 0.298912F + c.G * 0.586611F + c.B * 0.114478F)
            If cr > 255 Then cr = 255
            ConvGrayScaleColor = Color.FromArgb(CInt(c.A), cr, cr, cr)
        End If
    End Function

    'グレースケール変換行列を求める
    '戻り値:
    '   グレースケール変換行列
    Public Shared Function CreateGrayScaleImageColorMatrix() As Imaging.ColorMatrix
        ' In a ColorMatrix each row is an input component (R, G, B, A, constant) and each column
        ' an output component. The first three rows give every output colour channel the same
        ' weighted sum used by ConvGrayScaleColor, while alpha and the constant row pass through
        ' unchanged.
        Dim colorMatrixElements()() As Single = { _
            (New Single() {0.298912F, 0.298912F, 0.298912F, 0, 0}), _
            New Single() {0.586611F, 0.586611F, 0.586611F, 0, 0}, _
            New Single() {0.114478F, 0.114478F, 0.114478F, 0, 0}, _
            New Single() {0, 0, 0, 1, 0}, _
            New Single() {0, 0, 0, 0, 1}}
        Return New Imaging.ColorMatrix(colorMatrixElements)
    End Function

    '色変換行列を求める
    '戻り値
    '   色変換行列
    Public Shared Function CreateImageColorMatrix(ByVal color As Color) As Imaging.ColorMatrix
        ' Each output colour channel becomes half of the grayscale weighted sum plus the matching
        ' component of color, taken from the constant row. Output alpha is replaced by color's
        ' alpha, because the alpha row is all zeros. Example: for color (255, 0, 0) with alpha
        ' 255, a white pixel gives R = 0.5 + 1, G = B = 0.5 and alpha 1, on the 0..1 scale of the
        ' matrix.
        Dim r As Single = color.R / 255.0F
        Dim g As Single = color.G / 255.0F
        Dim b As Single = color.B / 255.0F
        Dim a As Single = color.A / 255.0F

        Const c As Single = 0.5F
        Dim r2 As Single = 0.298912F * c
        Dim g2 As Single = 0.586611F * c
        Dim b2 As Single = 0.114478F * c

        Dim colorMatrixElements()() As Single = _
            {New Single() {r2, r2, r2, 0, 0}, _
             New Single() {g2, g2, g2, 0, 0}, _
             New Single() {b2, b2, b2, 0, 0}, _
             New Single() {0, 0, 0, 0, 0}, _
             New Single() {r, g, b, a, 1}}
        Return New Imaging.ColorMatrix(colorMatrixElements)
    End Function

    'アルファ値操作行列を取得する
    '戻り値:
    '   アルファ値行列
    Public Shared Function CreateTranceparentImageColorMatrix(ByVal alphaRatio As Single) As Imaging.ColorMatrix
        ' Identity matrix except Matrix33, which scales alpha: 0.5 halves every pixel's alpha, and
        ' 1 leaves the image unchanged.
        CreateTranceparentImageColorMatrix = New Imaging.ColorMatrix
        With CreateTranceparentImageColorMatrix
            .Matrix00 = 1 : .Matrix11 = 1 : .Matrix22 = 1
            .Matrix33 = alphaRatio : .Matrix44 = 1
        End With
    End Function

    '色情報に増分を加える
    '引数情報:
    '   c1:ベースカラー
    '   a :アルファ値に加える増分
    '   r :R成分に加える増分
    '   g :G成分に加える増分
    '   b :B成分に加える増分
    '戻り値:
    '   増分が加えられた色情報
    Public Shared Function AddColor(ByVal c1 As Color, ByVal a As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer) As Color
        ' Adds the deltas to the base components and clamps each result to 0..255 before building
        ' the colour. Example: base R 200 with r = 100 gives 255, and with r = -250 gives 0.
        a = a + CType(c1.A, Integer)
        r = r + CType(c1.R, Integer)
        g = g + CType(c1.G, Integer)
        b = b + CType(c1.B, Integer)

        If a > 255 Then
            a = 255
        ElseIf a < 0 Then
            a = 0
        End If

        If r > 255 Then
            r = 255
        ElseIf r < 0 Then
            r = 0
        End If

        If g > 255 Then
            g = 255
        ElseIf g < 0 Then
            g = 0
        End If

        If b > 255 Then
            b = 255
        ElseIf b < 0 Then
            b = 0
        End If

        Return Color.FromArgb(a, r, g, b)

    End Function

    '色情報を反転する
    Public Shared Function InvertColor(ByVal c As Color) As Color
        ' Each colour channel becomes 255 minus its value, and alpha is kept. Example: (10, 20,
        ' 30) becomes (245, 235, 225).
        Return Color.FromArgb(CInt(c.A), 255 - CInt(c.R), 255 - CInt(c.G), 255 - CInt(c.B))
    End Function

    '色情報が空を指定している色に該当するかチェックする
    '戻り値:
    '   空の色情報と判断された場合、True
    Public Shared Function IsColorEmpty(ByVal c As Color) As Boolean
        ' Empty when Color.IsEmpty is set or all four ARGB components are zero; otherwise the
        ' function's default False is returned.
        IsColorEmpty = c.IsEmpty : If IsColorEmpty Then Exit Function
        If c.ToArgb = 0 Then Return True
    End Function

    '色情報がグレースケールカラーと判定されるかチェックする
    '戻り値:
    '   R、G、BのみでBlackとWhite成分を除いた色の時、True
    Public Shared Function IsColorGray(ByVal c As Color) As Boolean
        ' Gray means equal R, G and B while not comparing equal to Color.White or Color.Black;
        ' alpha is not examined.
        IsColorGray = False
        If c.B = c.G AndAlso c.B = c.R AndAlso _
            c <> Color.White AndAlso c <> Color.Black Then
            IsColorGray = True
        End If
    End Function

    ''' <summary>
    ''' Pairs a segment index in CreatePolygon's line list with the end that meets a node:
    ''' LinePointIndex 0 for P1 and 1 for P2. CreatePolygon also uses LinePointIndex + 1 as the bit
    ''' in checks that marks the direction leaving from that end.
    ''' </summary>
    Protected Structure SdoCreatePolygonPointInfo

        Public LineIndex As Integer
        Public LinePointIndex As Integer

        Public Sub New(ByVal lineIndex As Integer, ByVal linePointIndex As Integer)
            Me.LineIndex = lineIndex
            Me.LinePointIndex = linePointIndex
        End Sub
    End Structure

    ''' <summary>
    ''' Public constructor that does nothing; the class keeps no instance state.
    ''' </summary>
    Public Sub New()

    End Sub
End Class

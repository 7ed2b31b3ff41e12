''' <summary>
''' Represents a line segment as two SdoPoint endpoints and delegates distance, angle, midpoint,
''' on-line and intersection math to SdoTools. Emptiness, equality and the intersection endpoint
''' checks all go through SdoPoint.Identical rather than exact comparison, so they follow whatever
''' tolerance that method applies. The key methods build strings from SdoPoint's rounded form. Both
''' Identical and GetKey ignore direction.
''' </summary>
<Serializable()> _
Public Structure SdoLine
    Public P1 As SdoPoint
    Public P2 As SdoPoint

    Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Me.P1.X = x1
        Me.P1.Y = y1
        Me.P2.X = x2
        Me.P2.Y = y2
    End Sub

    Public Sub New(ByVal p1 As SdoPoint, ByVal p2 As SdoPoint)
        Me.P1 = p1
        Me.P2 = p2
    End Sub

    Public Function IsEmpty() As Boolean
        ' A line is empty when its two endpoints are identical, that is, it has zero length as
        ' judged by SdoPoint.
        Return Me.P1.Identical(Me.P2)
    End Function

    Public Shared Function IsEmpty(ByVal p1 As SdoPoint, ByVal p2 As SdoPoint) As Boolean
        Return p1.Identical(p2)
    End Function

    Public Shared Function IsEmpty(ByVal line As SdoLine) As Boolean
        Return line.P1.Identical(line.P2)
    End Function

    Public Function Identical(ByVal line As SdoLine) As Boolean
        ' Direction does not matter: (0,0)-(5,5) is identical to (5,5)-(0,0).
        If Me.P1.Identical(line.P1) = True AndAlso Me.P2.Identical(line.P2) = True Then
            Return True
        ElseIf Me.P1.Identical(line.P2) = True AndAlso Me.P2.Identical(line.P1) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function GetKey1() As String
        Return SdoPoint.GetRoundPoint(Me.P1).ToString & ", " & SdoPoint.GetRoundPoint(Me.P2).ToString
    End Function

    Public Function GetKey2() As String
        Return SdoPoint.GetRoundPoint(Me.P2).ToString & ", " & SdoPoint.GetRoundPoint(Me.P1).ToString
    End Function

    Public Function GetKey() As String
        ' Picks the smaller of the two orderings by string comparison. For A-B and B-A both
        ' orderings are the same pair of strings, so a line and its reverse get the same key.
        Dim key1 As String = GetKey1()
        Dim key2 As String = GetKey2()
        If key1 <= key2 Then
            Return key1
        Else
            Return key2
        End If
    End Function

    Public Function Length() As Double
        Return SdoTools.GetPointDistance(Me.P1, Me.P2)
    End Function

    Public Function PointOnLine(ByVal p As SdoPoint) As Boolean
        Return SdoTools.PointOnLine(p, Me.P1, Me.P2)
    End Function

    Public Function IntersectLine(ByVal otherLine As SdoLine, ByRef intersectPoint As SdoPoint) As Boolean
        Dim result As Boolean = False
        ' Reset first so the out value is a fresh point even when no intersection is found.
        intersectPoint = New SdoPoint
        If SdoTools.GetLineIntersectPoint(Me.P1, Me.P2, otherLine.P1, otherLine.P2, intersectPoint) = True Then
            ' A crossing that lands on any of the four endpoints, such as one line ending on the
            ' other, returns False, though intersectPoint still holds that point.
            If intersectPoint.Identical(Me.P1) = False AndAlso intersectPoint.Identical(Me.P2) = False Then
                If intersectPoint.Identical(otherLine.P1) = False AndAlso intersectPoint.Identical(otherLine.P2) = False Then
                    result = True
                End If
            End If
        End If
        Return result
    End Function

    Public Function GetAngle() As Double
        Return SdoTools.GetLineAngle(Me.P1, Me.P2)
    End Function

    Public Function GetMiddlePoint() As SdoPoint
        Return SdoTools.GetMiddlePoint(Me.P1, Me.P2)
    End Function

    Public Function IsVerticalForScreen() As Boolean
        ' Angles within 45..135 or 225..315 degrees, bounds included, count as vertical, so an
        ' exact 45-degree diagonal is vertical. An empty line also returns True.
        Dim result As Boolean = True
        If Me.IsEmpty() = False Then
            Dim degrees As Double = SdoMath.Degrees(GetAngle())
            If (degrees >= 45 AndAlso degrees <= 135) OrElse (degrees >= 225 AndAlso degrees <= 315) Then
            Else
                result = False
            End If
        End If
        Return result
    End Function

    Public Overrides Function ToString() As String
        Return Me.P1.ToString() & ", " & Me.P2.ToString()
    End Function

    Public Function ToRectRegion() As SdoRectRegion
        ' The rectangle constructor normalizes the corners, so a line from (5,1) to (2,4) becomes
        ' X1=2, Y1=1, X2=5, Y2=4.
        Return New SdoRectRegion(Me.P1, Me.P2)
    End Function

    ''' <summary>
    ''' Signs are reversed from ascending order, so using this as a sort comparison puts the longest
    ''' line first; equal lengths give 0.
    ''' </summary>
    Public Shared Function CompareLongLength(ByVal x As SdoLine, ByVal y As SdoLine) As Integer
        Dim result As Integer = 0
        Dim x_length As Double = x.Length()
        Dim y_length As Double = y.Length()
        If x_length > y_length Then
            result = -1
        ElseIf x_length < y_length Then
            result = 1
        End If
        Return result
    End Function
End Structure

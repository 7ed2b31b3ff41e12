''' <summary>
''' Represents an unbounded line through two points as a·x + b·y + c = 0, with coefficients fixed
''' once in the constructor, and finds where two such lines cross. The two-point overload builds a
''' temporary line and passes it to the line overload, which solves the pair by Cramer's rule.
''' </summary>
<Serializable> _
Public Structure SdoInfinityLine
    Public a, b, c As Double
    Private _p1, _p2 As SdoPoint
    Public Sub New(ByVal p1 As SdoPoint, ByVal p2 As SdoPoint)
        _p1 = p1
        _p2 = p2
        Me.a = p2.Y - p1.Y
        Me.b = -(p2.X - p1.X)
        ' Chosen so that p1 satisfies the equation; for example, p1 (0,0) and p2 (2,2) give a=2,
        ' b=-2, c=0.
        Me.c = -Me.b * p1.Y - Me.a * p1.X
    End Sub
    Public ReadOnly Property Point1() As SdoPoint
        Get
            Return _p1
        End Get
    End Property
    Public ReadOnly Property Point2() As SdoPoint
        Get
            Return _p2
        End Get
    End Property
    Public Function GetIntersectPoint(ByRef lp1 As SdoPoint, ByRef lp2 As SdoPoint, ByRef intersectPoint As SdoPoint) As Boolean
        Return Me.GetIntersectPoint(New SdoInfinityLine(lp1, lp2), intersectPoint)
    End Function
    Public Function GetIntersectPoint(ByRef infinityLine As SdoInfinityLine, ByRef intersectPoint As SdoPoint) As Boolean
        Dim rc As Boolean = False

        ' This is the determinant of the two coefficient pairs. When IdenticalPointValue treats it
        ' as zero, the lines are parallel or identical, so the method returns False and leaves
        ' intersectPoint as it was passed in.
        Dim div As Double = Me.a * infinityLine.b - infinityLine.a * Me.b
        If SdoPoint.IdenticalPointValue(div, 0.0) = False Then
            intersectPoint.X = (Me.b * infinityLine.c - infinityLine.b * Me.c) / div
            intersectPoint.Y = (infinityLine.a * Me.c - Me.a * infinityLine.c) / div
            rc = True
        End If

        Return rc
    End Function
End Structure

' Provides small geometry value types: an axis-aligned rectangle held as two corners, a
' width/height size, and four-sided margins. Most rectangle methods assume X1<=X2 and Y1<=Y2,
' which Optimize enforces by swapping per axis. The point and coordinate constructors call
' Optimize, while the copy constructor, Rotation, Offset and direct field writes leave the order
' as given. Bounding boxes are built by InitMaxMin followed by repeated AddMaxMin calls.
' Containment and contact tests also accept values that SdoPoint.IdenticalPointValue treats as
' equal to a bound.
Imports System.Drawing

<Serializable()> _
Public Structure SdoRectRegion
    Public X1 As Double
    Public Y1 As Double
    Public X2 As Double
    Public Y2 As Double

    ''' <summary>
    ''' Normalizes via Optimize: corners (10,5) and (2,8) give X1=2, Y1=5, X2=10, Y2=8.
    ''' </summary>
    Public Sub New(ByVal p1 As SdoPoint, ByVal p2 As SdoPoint)
        Me.X1 = p1.X
        Me.Y1 = p1.Y
        Me.X2 = p2.X
        Me.Y2 = p2.Y
        Me.Optimize()
    End Sub

    Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Me.X1 = x1
        Me.Y1 = y1
        Me.X2 = x2
        Me.Y2 = y2
        Me.Optimize()
    End Sub

    ''' <summary>
    ''' Copies the fields unchanged without normalizing; ToOptimize relies on this to return a
    ''' normalized copy while leaving the original as it was.
    ''' </summary>
    Public Sub New(ByVal sourceRect As SdoRectRegion)
        Me.X1 = sourceRect.X1
        Me.Y1 = sourceRect.Y1
        Me.X2 = sourceRect.X2
        Me.Y2 = sourceRect.Y2
    End Sub

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' Only an all-zero rectangle is empty; a zero-size rectangle at (3,3) is not.
            Return (Me.X1 = 0 AndAlso Me.Y1 = 0 AndAlso Me.X2 = 0 AndAlso Me.Y2 = 0)
        End Get
    End Property

    Public Sub Optimize()
        If Me.X1 > Me.X2 Then
            Dim old_value As Double = Me.X1
            Me.X1 = Me.X2
            Me.X2 = old_value
        End If
        If Me.Y1 > Me.Y2 Then
            Dim old_value As Double = Me.Y1
            Me.Y1 = Me.Y2
            Me.Y2 = old_value
        End If
    End Sub

    Public Function ToOptimize() As SdoRectRegion
        Dim result As New SdoRectRegion(Me)
        result.Optimize()
        Return result
    End Function

    ''' <summary>
    ''' Starts from inverted extremes so the first AddMaxMin call sets every side: after this,
    ''' adding the point (4,7) yields X1=4, Y1=7, X2=4, Y2=7.
    ''' </summary>
    Public Sub InitMaxMin()
        Me.X1 = Double.MaxValue
        Me.Y1 = Double.MaxValue
        Me.X2 = Double.MinValue
        Me.Y2 = Double.MinValue
    End Sub

    ''' <summary>
    ''' Compares minimum to minimum and maximum to maximum, so sourceRect must already be normalized
    ''' for the union to come out right.
    ''' </summary>
    Public Sub AddMaxMin(ByVal sourceRect As SdoRectRegion)
        If sourceRect.X1 < Me.X1 Then Me.X1 = sourceRect.X1
        If sourceRect.Y1 < Me.Y1 Then Me.Y1 = sourceRect.Y1
        If sourceRect.X2 > Me.X2 Then Me.X2 = sourceRect.X2
        If sourceRect.Y2 > Me.Y2 Then Me.Y2 = sourceRect.Y2
    End Sub

    Public Sub AddMaxMin(ByVal sourcePoint As SdoPoint)
        If sourcePoint.X < Me.X1 Then Me.X1 = sourcePoint.X
        If sourcePoint.Y < Me.Y1 Then Me.Y1 = sourcePoint.Y
        If sourcePoint.X > Me.X2 Then Me.X2 = sourcePoint.X
        If sourcePoint.Y > Me.Y2 Then Me.Y2 = sourcePoint.Y
    End Sub

    Public ReadOnly Property Width() As Double
        Get
            ' Abs keeps Width and Height positive even for an un-normalized rectangle.
            Return Math.Abs(Me.X2 - Me.X1)
        End Get
    End Property

    Public ReadOnly Property Height() As Double
        Get
            Return Math.Abs(Me.Y2 - Me.Y1)
        End Get
    End Property

    Public ReadOnly Property Center() As SdoPoint
        Get
            Return New SdoPoint((Me.X1 + Me.X2) / 2.0, (Me.Y1 + Me.Y2) / 2.0)
        End Get
    End Property

    ''' <summary>
    ''' Rotates only the two stored corners about pin and stores them as they come. The result may
    ''' need Optimize, and it is not the bounding box of the rotated shape, whose other two corners
    ''' are not used.
    ''' </summary>
    Public Sub Rotation(ByVal pin As SdoPoint, ByVal angle As Double)
        Dim p1 As SdoPoint = SdoTools.GetRotationPoint(Me.ToPoint1(), pin, angle)
        Dim p2 As SdoPoint = SdoTools.GetRotationPoint(Me.ToPoint2(), pin, angle)
        Me.X1 = p1.X
        Me.Y1 = p1.Y
        Me.X2 = p2.X
        Me.Y2 = p2.Y
    End Sub

    Public Sub Offset(ByVal dp As SdoPoint)
        Me.Offset(dp.X, dp.Y)
    End Sub

    Public Sub Offset(ByVal dx As Double, ByVal dy As Double)
        Me.X1 += dx
        Me.Y1 += dy
        Me.X2 += dx
        Me.Y2 += dy
    End Sub

    Public Sub Subtract(ByVal dp As SdoPoint)
        Me.Subtract(dp.X, dp.Y)
    End Sub

    ''' <summary>
    ''' Subtract is Offset with negated deltas: subtracting (2,3) from 0,0,4,4 gives -2,-3,2,1.
    ''' </summary>
    Public Sub Subtract(ByVal dx As Double, ByVal dy As Double)
        Me.X1 -= dx
        Me.Y1 -= dy
        Me.X2 -= dx
        Me.Y2 -= dy
    End Sub

    Public Sub Round()
        Me.X1 = SdoPoint.GetRoundPointValue(Me.X1)
        Me.Y1 = SdoPoint.GetRoundPointValue(Me.Y1)
        Me.X2 = SdoPoint.GetRoundPointValue(Me.X2)
        Me.Y2 = SdoPoint.GetRoundPointValue(Me.Y2)
    End Sub

    Public Overrides Function ToString() As String
        Return Me.X1.ToString() & ", " & Me.Y1.ToString() & ", " & Me.X2.ToString() & ", " & Me.Y2.ToString()
    End Function

    Public Function ToPoint1() As SdoPoint
        Return New SdoPoint(Me.X1, Me.Y1)
    End Function

    Public Function ToPoint2() As SdoPoint
        Return New SdoPoint(Me.X2, Me.Y2)
    End Function

    Public Function ToSize() As SdoSize
        Return New SdoSize(Me.Width(), Me.Height())
    End Function

    ''' <summary>
    ''' Inclusive on both ends and assumes X1&lt;=X2. A value just outside a bound still passes when
    ''' IdenticalPointValue treats it as equal to that bound; InPointY follows the same rule.
    ''' </summary>
    Public Function InPointX(ByVal x As Double) As Boolean
        Dim base_value As Double = x
        Dim result As Boolean = False
        If (base_value >= Me.X1 OrElse SdoPoint.IdenticalPointValue(Me.X1, base_value)) AndAlso _
           (base_value <= Me.X2 OrElse SdoPoint.IdenticalPointValue(Me.X2, base_value)) Then
            result = True
        End If
        Return result
    End Function

    Public Function InPointY(ByVal y As Double) As Boolean
        Dim base_value As Double = y
        Dim result As Boolean = False
        If (base_value >= Me.Y1 OrElse SdoPoint.IdenticalPointValue(base_value, Me.Y1)) AndAlso _
           (base_value <= Me.Y2 OrElse SdoPoint.IdenticalPointValue(base_value, Me.Y2)) Then
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' A point on an edge or corner counts as inside.
    ''' </summary>
    Public Function InPoint(ByVal p As SdoPoint) As Boolean
        Return (Me.InPointX(p.X) AndAlso Me.InPointY(p.Y))
    End Function


    ''' <summary>
    ''' Separating-axis test: it returns False only when one rectangle lies wholly past the other on
    ''' some axis and the gap edges are not treated as equal. Touching edges therefore count as
    ''' contact; with X ranges 0..10 and 10..20 the result is True.
    ''' </summary>
    Public Function IsContact(ByVal other As SdoRectRegion) As Boolean
        Dim result As Boolean = True
        If Me.X2 < other.X1 AndAlso SdoPoint.IdenticalPointValue(Me.X2, other.X1) = False Then
            result = False
        ElseIf other.X2 < Me.X1 AndAlso SdoPoint.IdenticalPointValue(other.X2, Me.X1) = False Then
            result = False
        ElseIf Me.Y2 < other.Y1 AndAlso SdoPoint.IdenticalPointValue(Me.Y2, other.Y1) = False Then
            result = False
        ElseIf other.Y2 < Me.Y1 AndAlso SdoPoint.IdenticalPointValue(other.Y2, Me.Y1) = False Then
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Corners in the order (X1,Y1), (X2,Y1), (X2,Y2), (X1,Y2), walking around the rectangle.
    ''' GetMiddlePoints follows the same turning order, starting from the midpoint of the Y1 edge.
    ''' </summary>
    Public Function GetTipPoints() As SdoPointCollection
        Dim result As New SdoPointCollection(4)
        result.Add(Me.X1, Me.Y1)
        result.Add(Me.X2, Me.Y1)
        result.Add(Me.X2, Me.Y2)
        result.Add(Me.X1, Me.Y2)
        Return result
    End Function

    Public Function GetMiddlePoints() As SdoPointCollection
        Dim result As New SdoPointCollection(4)
        Dim x As Double = (Me.X1 + Me.X2) / 2.0
        Dim y As Double = (Me.Y1 + Me.Y2) / 2.0
        result.Add(x, Me.Y1)
        result.Add(Me.X2, y)
        result.Add(x, Me.Y2)
        result.Add(Me.X1, y)
        Return result
    End Function

    ''' <summary>
    ''' Interleaves corners and edge midpoints around the rectangle, starting at (X1,Y1).
    ''' GetAllPoints returns the same eight and adds the center as the ninth.
    ''' </summary>
    Public Function GetAroundPoints() As SdoPointCollection
        Dim result As New SdoPointCollection(8)
        Dim x As Double = (Me.X1 + Me.X2) / 2.0
        Dim y As Double = (Me.Y1 + Me.Y2) / 2.0
        result.Add(Me.X1, Me.Y1)
        result.Add(x, Me.Y1)
        result.Add(Me.X2, Me.Y1)
        result.Add(Me.X2, y)
        result.Add(Me.X2, Me.Y2)
        result.Add(x, Me.Y2)
        result.Add(Me.X1, Me.Y2)
        result.Add(Me.X1, y)
        Return result
    End Function

    Public Function GetAllPoints() As SdoPointCollection
        Dim result As New SdoPointCollection(9)
        Dim x As Double = (Me.X1 + Me.X2) / 2.0
        Dim y As Double = (Me.Y1 + Me.Y2) / 2.0
        result.Add(Me.X1, Me.Y1)
        result.Add(x, Me.Y1)
        result.Add(Me.X2, Me.Y1)
        result.Add(Me.X2, y)
        result.Add(Me.X2, Me.Y2)
        result.Add(x, Me.Y2)
        result.Add(Me.X1, Me.Y2)
        result.Add(Me.X1, y)
        result.Add(x, y)
        Return result
    End Function
End Structure

<Serializable()> _
Public Structure SdoSize
    Public Width As Double
    Public Height As Double

    Public Sub New(ByVal width As Double, ByVal height As Double)
        Me.Width = width
        Me.Height = height
    End Sub

    ''' <summary>
    ''' Integer Size values convert to Double without loss.
    ''' </summary>
    Public Sub New(ByVal size As Size)
        Me.Width = size.Width
        Me.Height = size.Height
    End Sub

    Public Sub New(ByVal size As SizeF)
        Me.Width = size.Width
        Me.Height = size.Height
    End Sub

    Public ReadOnly Property Center() As SdoPoint
        Get
            ' Half of each extent measured from the origin, not a position within any drawing.
            Return New SdoPoint(Me.Width / 2.0, Me.Height / 2.0)
        End Get
    End Property
End Structure

<Serializable()> _
Public Structure SdoMargins
    Public Left As Double
    Public Right As Double
    Public Top As Double
    Public Bottom As Double

    Public Sub New(ByVal left As Double, ByVal right As Double, ByVal top As Double, ByVal bottom As Double)
        Me.Left = left
        Me.Right = right
        Me.Top = top
        Me.Bottom = bottom
    End Sub

    Public Sub New(ByVal margins As SdoMargins)
        Me.Left = margins.Left
        Me.Right = margins.Right
        Me.Top = margins.Top
        Me.Bottom = margins.Bottom
    End Sub

    Public Function IsEmpty() As Boolean
        Return (Me.Left = 0 AndAlso Me.Right = 0 AndAlso Me.Top = 0 AndAlso Me.Bottom = 0)
    End Function

    Public ReadOnly Property TotalWidth As Double
        Get
            ' Horizontal space taken by the margins; TotalHeight is the vertical counterpart.
            Return Me.Left + Me.Right
        End Get
    End Property

    Public ReadOnly Property TotalHeight As Double
        Get
            Return Me.Top + Me.Bottom
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return "Left=" & Me.Left.ToString & _
               ", Right=" & Me.Right.ToString & _
               ", Top=" & Me.Top.ToString & _
               ", Bottom=" & Me.Bottom.ToString
    End Function
End Structure

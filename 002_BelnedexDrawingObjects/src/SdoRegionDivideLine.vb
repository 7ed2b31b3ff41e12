''' <summary>
''' Holds a two-point segment with a separate Invalid flag for each endpoint, plus a position type
''' that names one endpoint of such a segment. GetPointKey gives a direction-independent string key
''' for the segment. SdoRegionDivideLinePosition orders positions by the X of the endpoint it refers
''' to, so a list of positions sorts left to right.
''' </summary>
<Serializable()> _
Public Class SdoRegionDivideLine
    Private _point0 As SdoPoint
    Private _invalid0 As Boolean
    Private _point1 As SdoPoint
    Private _invalid1 As Boolean

    Default Public Property Item(ByVal index As Integer) As SdoPoint
        Get
            ' Index 0 selects the first point and any other index selects the second, so 1, -1 and
            ' 5 all reach the same point; Invalid follows the same rule.
            Select Case index
                Case 0
                    Return _point0
                Case Else
                    Return _point1
            End Select
        End Get
        Set(value As SdoPoint)
            If index = 0 Then
                _point0 = value
            Else
                _point1 = value
            End If
        End Set
    End Property

    Public Property Invalid(ByVal index As Integer) As Boolean
        Get
            Return If(index = 0, _invalid0, _invalid1)
        End Get
        Set(value As Boolean)
            If index = 0 Then
                _invalid0 = value
            Else
                _invalid1 = value
            End If
        End Set
    End Property

    Public Function GetPointKey() As String
        Dim result As String = Nothing
        Dim p0 As String = SdoPoint.GetRoundPoint(_point0).ToString
        Dim p1 As String = SdoPoint.GetRoundPoint(_point1).ToString
        ' Rounded endpoint strings are placed smaller-first and joined by a colon, so the segments
        ' A-B and B-A give the same key.
        If p0 <= p1 Then
            result = p0 & ":" & p1
        Else
            result = p1 & ":" & p0
        End If
        Return result
    End Function

    Public Sub New(ByVal point0 As SdoPoint, ByVal point1 As SdoPoint)
        _point0 = point0
        _point1 = point1
    End Sub

    Public Sub New(ByVal line As SdoLine)
        _point0 = New SdoPoint(line.P1)
        _point1 = New SdoPoint(line.P2)
    End Sub
End Class

''' <summary>
''' 座標分割用線分の位置を表すクラス
''' </summary>
<Serializable()> _
Public Class SdoRegionDivideLinePosition
    Implements IComparable(Of SdoRegionDivideLinePosition)
    Public DivideLine As SdoRegionDivideLine = Nothing
    ''' <summary>
    ''' Assigning Nothing to an Integer gives 0, so a position left at its default refers to the
    ''' first point.
    ''' </summary>
    Public PointIndex As Integer = Nothing
    Public Sub New(ByVal divideLine As SdoRegionDivideLine, ByVal pointIndex As Integer)
        Me.DivideLine = divideLine
        Me.PointIndex = pointIndex
    End Sub
    ''' <summary>
    ''' 座標分割用線分の特定のインデックス位置の座標値
    ''' </summary>
    Public ReadOnly Property Point As SdoPoint
        Get
            ' Reads through DivideLine each time, so later changes to that segment's points show
            ' up here.
            Return Me.DivideLine(Me.PointIndex)
        End Get
    End Property

    Public Function CompareTo(other As SdoRegionDivideLinePosition) As Integer Implements IComparable(Of SdoRegionDivideLinePosition).CompareTo
        ' Only X is compared. Positions with equal X return 0 whatever their Y, because Nothing
        ' starts the result at 0.
        Dim result As Integer = Nothing
        If Me.Point.X < other.Point.X Then
            result = -1
        ElseIf Me.Point.X > other.Point.X Then
            result = 1
        End If
        Return result
    End Function
End Class

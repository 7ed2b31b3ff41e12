    ''' <summary>
    ''' 有効にする場合にTrue
    ''' </summary>
    ''' <remarks></remarks>
<Serializable()>
Public Class SdoAllowSnaps
    ''' <summary>
    ''' Every snap type is enabled when the object is created.
    ''' </summary>
    Public IntersectionPoint As Boolean = True
    ''' <summary>
    ''' CornerPoint through Arc2AngleSnap also start True, so a new instance allows all twelve snap
    ''' kinds until a flag is cleared, either directly or through SetAllowSnap.
    ''' </summary>
    Public CornerPoint As Boolean = True
    Public MiddlePoint As Boolean = True
    Public CenterPoint As Boolean = True
    Public ConnectionPoint As Boolean = True
    Public LocationPoint As Boolean = True
    Public OnLinePoint As Boolean = True
    Public RightAngleAwayConnectionPoint As Boolean = True
    Public PolePoint As Boolean = True
    Public GridIntersectionPoint As Boolean = True
    Public GridOnLinePoint As Boolean = True
    Public Arc2AngleSnap As Boolean = True
    ''' <summary>
    ''' Each enum value sets exactly one field. A value not listed leaves every field unchanged.
    ''' </summary>
    Public Sub SetAllowSnap(ByVal snapTypes As SdoSnapTypes, ByVal value As Boolean)
        ' Each call changes one snap kind. For example, SetAllowSnap(SdoSnapTypes.交点, False)
        ' followed by SetAllowSnap(SdoSnapTypes.端点, False) clears IntersectionPoint and
        ' CornerPoint and leaves the other ten True.
        Select Case snapTypes
            Case SdoSnapTypes.交点
                IntersectionPoint = value
            Case SdoSnapTypes.端点
                CornerPoint = value
            Case SdoSnapTypes.中点
                MiddlePoint = value
            Case SdoSnapTypes.中心点
                CenterPoint = value
            Case SdoSnapTypes.接続点
                ConnectionPoint = value
            Case SdoSnapTypes.指標点
                LocationPoint = value
            Case SdoSnapTypes.線上点
                OnLinePoint = value
            ' Only these case labels tie each enum member to its field, so when either list
            ' changes, keep the pairs in step.
            Case SdoSnapTypes.水平垂直先の接続点
                RightAngleAwayConnectionPoint = value
            Case SdoSnapTypes.極点
                PolePoint = value
            Case SdoSnapTypes.グリッド交点
                GridIntersectionPoint = value
            Case SdoSnapTypes.グリッド線上点
                GridOnLinePoint = value
            ' A field added above without a matching case here can be changed only by assigning it
            ' directly.
            Case SdoSnapTypes.円弧2角度スナップ
                Arc2AngleSnap = value
        End Select

    End Sub

End Class

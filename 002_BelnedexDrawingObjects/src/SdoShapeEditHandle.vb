''' <summary>
''' 図形編集時に使用するハンドルを表すクラス
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure SdoShapeEditHandle
    ''' <summary>ハンドルのタイプ</summary>
    Public HandleType As SdoShapeEditHandleTypes
    ''' <summary>座標</summary>
    Public Point As SdoPoint
    ''' <summary>ロック</summary>
    Public MoveLocked As Boolean
    ''' <summary>ピン</summary>
    Public PinFlag As Boolean
    ''' <summary>頂点ポイントのインデックス</summary>
    Public VertexesPointIndex As Integer
    ''' <summary>機能点のステータス</summary>
    Public FunctionPointStatus As Boolean
    ''' <summary>機能点のタイプ</summary>
    Public FunctionPointType As SdoFunctionPointTypes

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal handleType As SdoShapeEditHandleTypes)
        ' Defaults used by the shorter constructors: point (0, 0), no lock, no pin, vertex index
        ' -1, function point status False and type ConnectPoint.
        Me.New(handleType, New SdoPoint(0.0R, 0.0R), False, False, -1, False, SdoFunctionPointTypes.ConnectPoint)
    End Sub

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal handleType As SdoShapeEditHandleTypes, _
                   ByVal point As SdoPoint)
        ' Same defaults as above except for the given point.
        Me.New(handleType, point, False, False, -1, False, SdoFunctionPointTypes.ConnectPoint)
    End Sub

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal handleType As SdoShapeEditHandleTypes, _
                   ByVal point As SdoPoint, _
                   ByVal moveLocked As Boolean)
        ' Same defaults, keeping the given point and move lock.
        Me.New(handleType, point, moveLocked, False, -1, False, SdoFunctionPointTypes.ConnectPoint)
    End Sub

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal handleType As SdoShapeEditHandleTypes, _
                   ByVal point As SdoPoint, _
                   ByVal moveLocked As Boolean, _
                   ByVal pinFlag As Boolean)
        ' Same defaults, keeping the given point, move lock and pin flag.
        Me.New(handleType, point, moveLocked, pinFlag, -1, False, SdoFunctionPointTypes.ConnectPoint)
    End Sub

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal handleType As SdoShapeEditHandleTypes, _
                   ByVal point As SdoPoint, _
                   ByVal moveLocked As Boolean, _
                   ByVal pinFlag As Boolean, _
                   ByVal vertexesPointIndex As Integer)
        ' Only the function point status and type still take their defaults, False and
        ' ConnectPoint.
        Me.New(handleType, point, moveLocked, pinFlag, vertexesPointIndex, False, SdoFunctionPointTypes.ConnectPoint)
    End Sub

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal handleType As SdoShapeEditHandleTypes, _
                   ByVal point As SdoPoint, _
                   ByVal moveLocked As Boolean, _
                   ByVal pinFlag As Boolean, _
                   ByVal vertexesPointIndex As Integer, _
                   ByVal functionPointStatus As Boolean, _
                   ByVal functionPointType As SdoFunctionPointTypes)
        ' Every field is set here because a structure constructor must assign all of them before
        ' use; the other constructors funnel into this one.
        Me.HandleType = handleType
        Me.Point = point
        Me.MoveLocked = moveLocked
        Me.PinFlag = pinFlag
        Me.VertexesPointIndex = vertexesPointIndex
        Me.FunctionPointStatus = functionPointStatus
        Me.FunctionPointType = functionPointType
    End Sub

    ''' <summary>
    ''' ピン位置から編集ハンドルのタイプを取得する
    ''' </summary>
    ''' <param name="pinType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetHandleType(ByVal pinType As SdoShapePinTypes) As SdoShapeEditHandleTypes
        ' 移動 is the fallback, so CenterMiddle and any pin value not listed in the Select both give
        ' 移動.
        Dim retValue As SdoShapeEditHandleTypes = SdoShapeEditHandleTypes.移動

        ' Each named pin position maps to exactly one handle type; e.g. LeftTop gives 左上 and
        ' RightBottom gives 右下.
        Select Case pinType
            Case SdoShapePinTypes.CenterBottom
                retValue = SdoShapeEditHandleTypes.下中
            Case SdoShapePinTypes.CenterMiddle
                retValue = SdoShapeEditHandleTypes.移動
            Case SdoShapePinTypes.CenterTop
                retValue = SdoShapeEditHandleTypes.上中
            Case SdoShapePinTypes.LeftBottom
                retValue = SdoShapeEditHandleTypes.左下
            Case SdoShapePinTypes.LeftMiddle
                retValue = SdoShapeEditHandleTypes.左中
            Case SdoShapePinTypes.LeftTop
                retValue = SdoShapeEditHandleTypes.左上
            Case SdoShapePinTypes.RightBottom
                retValue = SdoShapeEditHandleTypes.右下
            Case SdoShapePinTypes.RightMiddle
                retValue = SdoShapeEditHandleTypes.右中
            Case SdoShapePinTypes.RightTop
                retValue = SdoShapeEditHandleTypes.右上
        End Select

        Return retValue
    End Function
End Structure

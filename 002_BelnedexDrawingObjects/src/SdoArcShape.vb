' Keeps an arc as two end vertices plus Center, Radius and a StartAngle/EndAngle pair in radians.
' CreateEditHandles adds handles in a fixed order: start, end, a point halfway along the arc, then
' the move handle and connection points. DrawEditHandleMoving and MoveHandleOffset read the first
' three by index and fit a circle through them. One only previews the result; the other writes it
' back into Center, Radius, the vertices and the angles. RefreshBefore turns the angles into
' outline points in WorkDatas, while the rotate, mirror and XML-load paths measure the angles
' again from the vertices so the two descriptions agree.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports Belnedex.DrawingObjects.Utilities

''' <summary>
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class SdoArcShape
    Inherits SdoShape

    ''' <summary>
    ''' Angle in radians of vertex 0 around Center; RefreshBefore normalizes it with RepairRadians
    ''' and RefreshVertex rebuilds vertex 0 from it.
    ''' </summary>
    Public StartAngle As Double = 0.0
    ''' <summary>
    ''' Angle in radians of vertex 1 around Center; when it is below StartAngle, CreateEditHandles
    ''' treats the arc as wrapping past 2π to reach it.
    ''' </summary>
    Public EndAngle As Double = 0.0
    Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
        MyBase.New(ownerCollection, key, layerKey)
    End Sub

    Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
        Get
            Return SdoShapeTypes.円弧
        End Get
    End Property

    '図形の基本寸法（０：点、１：線、２：面、３：立体）
    Public Overrides ReadOnly Property ShapeDimension() As SdoShapeDimensions
        Get
            Return SdoShapeDimensions.次元1
        End Get
    End Property

#Region "描画"

#End Region

#Region " 図形編集ハンドルの移動時の描画 "

    ''' <summary>
    ''' 編集ハンドルの移動時の図形の描画
    ''' </summary>
    ''' <param name="d">描画情報クラス</param>
    ''' <remarks></remarks>
    Public Overrides Sub DrawEditHandleMoving(ByVal d As SdoMouseActionDrawArgs, ByRef editHandle As SdoShapeEditHandle, _
                                 ByVal offsetX As Double, ByVal offsetY As Double)

        ' The move handle only translates the whole shape, so the shared moving outline is drawn
        ' instead of refitting a circle.
        If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            DrawMoving(d, offsetX, offsetY)
            Exit Sub
        End If

        ' Items 0, 1 and 2 are the 始点, 終点 and 中心点 handles in the order CreateEditHandles adds
        ' them; with fewer than three nothing is previewed.
        If _editHandles.Count >= 3 Then
            Dim p1 As SdoPoint = _editHandles.Item(0).Point
            Dim p2 As SdoPoint = _editHandles.Item(1).Point
            Dim p3 As SdoPoint = _editHandles.Item(2).Point
            ' Only the dragged point is shifted, so the preview circle passes through its new
            ' position and the two points left where they were.
            Select Case editHandle.HandleType
                Case SdoShapeEditHandleTypes.始点
                    p1.X += offsetX
                    p1.Y += offsetY
                Case SdoShapeEditHandleTypes.終点
                    p2.X += offsetX
                    p2.Y += offsetY
                Case SdoShapeEditHandleTypes.中心点
                    p3.X += offsetX
                    p3.Y += offsetY
                Case Else
                    '何もしない
            End Select
            Dim middle As New SdoPoint
            Dim radius As Double = 0.0
            ' GetCircleData receives start, middle handle and end, and fills middle and radius;
            ' when it reports failure no preview is drawn.
            If SdoTools.GetCircleData(p1, p3, p2, middle, radius) Then
                Dim vtxs As SdoPointCollection = Nothing
                ' The CCW result picks which end point goes first to CreateArcPoints, the same
                ' swap MoveHandleOffset applies before storing the vertices, so the preview and
                ' the committed arc use one ordering.
                If SdoTools.CCW(p1, p2, p3) = 1 Then
                    vtxs = SdoTools.CreateArcPoints(middle, radius, p2, p1, _
                                                    CircleDivMinCount, CircleDivMaxLineLength)
                Else
                    vtxs = SdoTools.CreateArcPoints(middle, radius, p1, p2, _
                                                    CircleDivMinCount, CircleDivMaxLineLength)
                End If
                d.Device.DrawLines(d.DrawPen, vtxs)
            End If
        End If

    End Sub

#End Region

#Region " 編集ハンドルの作成 "

    ''' <summary>
    ''' 図形の編集ハンドルを作成する
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub CreateEditHandles()
        ' The collection is created on first use and cleared, so repeated calls rebuild the
        ' handles instead of appending to old ones.
        If _editHandles Is Nothing Then _editHandles = New SdoShapeEditHandleCollection
        _editHandles.Clear()
        _editHandles.Add(SdoShapeEditHandleTypes.始点, _
                         Vertexes.Item(0), _
                         Me.MoveLocked, _
                         Me.SizeLocked, _
                         False, _
                         -1, _
                         False, _
                         0)
        _editHandles.Add(SdoShapeEditHandleTypes.終点, _
                         Vertexes.Item(1), _
                         MoveLocked, _
                         SizeLocked, _
                         False, _
                         -1, _
                         False, _
                         0)
        ' Example: start 3π/2 (4.712) and end π/2 (1.571) gives end < start, so end becomes 7.854
        ' and the middle is 6.283 (2π), on the arc's side of the circle; without the wrap the
        ' middle would be π, on the opposite side.
        Dim sARad = StartAngle
        Dim eARad = EndAngle
        If eARad < sARad Then
            eARad = eARad + (2 * Math.PI)
        End If
        Dim middleARad = (sARad + eARad) / 2
        ' A point Radius to the right of Center, rotated by the middle angle, lies on the arc
        ' halfway between the ends; the 中心点 handle sits there, not at Center.
        Dim middleP = New SdoPoint(Center.X + Radius, Center.Y)
        middleP = SdoTools.GetRotationPoint(middleP, Center, middleARad)
        _editHandles.Add(SdoShapeEditHandleTypes.中心点, _
                         middleP, _
                         MoveLocked, _
                         SizeLocked, _
                         False, _
                         -1, _
                         False, _
                         0)

        ' A zero-radius arc, which RefreshBefore treats as a straight segment, gets no move
        ' handle.
        If Radius <> 0 Then
            _editHandles.Add(SdoShapeEditHandleTypes.移動, _
                             _pin, _
                             MoveLocked, _
                             SizeLocked, _
                             False, _
                             -1, _
                             False, _
                             0)
        End If
        ' Connection-point handles are added only for a shape without a parent or with ParentAsync
        ' set.
        If _parentShapeKey = -1 OrElse ParentAsync Then
            AddConnectPointEditHandle(_editHandles)
        End If
        ' Child shapes still present in the owner collection rebuild their own handles; keys that
        ' are no longer there are skipped.
        For Each childKey In ChildShapeKeys
            If _ownerCollection.Contains(childKey) Then
                Dim child = _ownerCollection.Item(childKey)
                child.CreateEditHandles()
            End If
        Next
    End Sub

#End Region

#Region " 図形編集ハンドルの移動 "

    ''' <summary>
    ''' 編集ハンドルの移動に伴う図形の移動（拡大・回転・傾斜）
    ''' </summary>
    ''' <param name="editHandle"></param>
    ''' <param name="offsetX"></param>
    ''' <param name="offsetY"></param>
    ''' <remarks></remarks>
    Public Overrides Sub MoveHandleOffset(ByRef editHandle As SdoShapeEditHandle, _
                                          ByVal offsetX As Double, ByVal offsetY As Double)

        ' The move handle translates the whole arc through MoveOffset and never refits the circle.
        If editHandle.HandleType = SdoShapeEditHandleTypes.移動 Then
            MoveOffset(offsetX, offsetY)
            Exit Sub
        End If

        ' Same index convention as the preview, but without a count check, so CreateEditHandles
        ' must have run first.
        Dim p1 As SdoPoint = _editHandles.Item(0).Point
        Dim p2 As SdoPoint = _editHandles.Item(1).Point
        Dim p3 As SdoPoint = _editHandles.Item(2).Point
        Select Case editHandle.HandleType
            Case SdoShapeEditHandleTypes.始点
                p1.X += offsetX
                p1.Y += offsetY
            Case SdoShapeEditHandleTypes.終点
                p2.X += offsetX
                p2.Y += offsetY
            Case SdoShapeEditHandleTypes.中心点
                p3.X += offsetX
                p3.Y += offsetY
            Case Else
                '何もしない
        End Select

        '円弧上の２点がClockwise（時計廻り）の順番に並んでいないとエラーになるため
        'このチェックを入れる
        If SdoTools.CCW(p1, p2, p3) = 1 Then
            Dim a = p1
            p1 = p2
            p2 = a
        End If

        ' On success the fitted circle through start, middle handle and end replaces Center and
        ' Radius.
        If SdoTools.GetCircleData(p1, p3, p2, Center, Radius) Then
            'ここで回転を取り消す
            If _angleRadians <> 0 Then
                ' The points were taken in the rotated frame; turning them back by _angleRadians
                ' about the new Center stores the vertices unrotated, and the angles below are
                ' measured from those unrotated points.
                Dim rad As Double = 0
                If _angleRadians <> 0 Then
                    rad = -_angleRadians
                End If
                p1 = SdoTools.GetRotationPoint(p1, Center, rad)
                p2 = SdoTools.GetRotationPoint(p2, Center, rad)
            End If
            Vertexes.Item(0) = p1
            Vertexes.Item(1) = p2
            ' Measuring both angles from the stored vertices lets RefreshBefore and RefreshVertex
            ' reproduce the same end points.
            StartAngle = SdoTools.GetLineAngle(Center, p1)
            EndAngle = SdoTools.GetLineAngle(Center, p2)
        Else
            ' When no circle can be fitted, the arc collapses to a straight segment with Radius 0
            ' and Center at the midpoint; if both ends coincide, the middle handle's point becomes
            ' the second end.
            If p1.Identical(p2) Then p2 = p3
            Vertexes.Item(0) = p1
            Vertexes.Item(1) = p2
            Radius = 0
            Center = SdoTools.GetMiddlePoint(p1, p2)
            StartAngle = SdoTools.GetLineAngle(Center, p1)
            EndAngle = SdoTools.GetLineAngle(Center, p2)
        End If

    End Sub

#End Region

#Region " コピー "

    ''' <summary>
    ''' 複製時に内部変数にデータを引き写す
    ''' </summary>
    ''' <param name="sourceItem"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Import(ByVal sourceItem As SdoShape)
        MyBase.Import(sourceItem)

        ' Only another arc supplies angles; any other source leaves them as they were after the
        ' base Import.
        Dim srcItem As SdoArcShape = TryCast(sourceItem, SdoArcShape)
        If srcItem IsNot Nothing Then
            With srcItem
                StartAngle = .StartAngle
                EndAngle = .EndAngle
            End With
        End If
    End Sub

#End Region

#Region "ファイル読込み書込み"

    ''' <summary>
    ''' クラスのプロパティなどの情報をシリアライズし、まとめて返す
    ''' </summary>
    ''' <param name="isClipboardCopy"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Serialize(ByVal isClipboardCopy As Boolean) As SdoSerializeData
        Dim res As SdoSerializeData = MyBase.Serialize(isClipboardCopy)

        ' The key names must match the ones Deserialize looks up.
        res.Add("StartAngle", SerializeTools.ToBytes(StartAngle))
        res.Add("EndAngle", SerializeTools.ToBytes(EndAngle))

        Return res
    End Function

    ''' <summary>
    ''' シリアライズされたデータをクラスのプロパティに反映する
    ''' </summary>
    ''' <param name="datas"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Deserialize(ByVal datas As SdoSerializeData)

        MyBase.Deserialize(datas)

        ' A missing key, or a value that is not a byte array, leaves the angle at its current
        ' value.
        Dim bytes1 As Byte() = TryCast(datas.Item("StartAngle"), Byte())
        Dim ofs1 As Integer = 0
        If bytes1 IsNot Nothing Then
            StartAngle = SerializeTools.ToDouble(bytes1, ofs1)
        End If

        Dim bytes2 As Byte() = TryCast(datas.Item("EndAngle"), Byte())
        Dim ofs2 As Integer = 0
        If bytes2 IsNot Nothing Then
            EndAngle = SerializeTools.ToDouble(bytes2, ofs2)
        End If
    End Sub
#End Region

#Region "再構成"

    Protected Overrides Sub RefreshBefore()
        '基点の再計算
        If Not (_pinType = SdoShapePinTypes.Custom) Then
            ' Unless the pin type is Custom, the pin follows Center.
            _pin = Center
        End If
        '円弧の角度を修正する
        StartAngle = SdoMath.RepairRadians(StartAngle)
        EndAngle = SdoMath.RepairRadians(EndAngle)
        '円データを作成
        Dim points As SdoPointCollection = Nothing
        ' Radius 0 marks the degenerate case: the outline is just the two vertices, and Center and
        ' the pin are both forced to their midpoint, even for a Custom pin.
        If Radius = 0 Then
            points = New SdoPointCollection
            points.Add(Vertexes.Item(0))
            points.Add(Vertexes.Item(1))
            Center = SdoTools.GetMiddlePoint(Vertexes.Item(0), Vertexes.Item(1))
            _pin = Center
        Else
            ' Otherwise the outline is generated along the circle from StartAngle to EndAngle, its
            ' density set by CircleDivMinCount and CircleDivMaxLineLength.
            points = SdoTools.CreateArcPoints(Center, Radius, StartAngle, EndAngle, CircleDivMinCount, CircleDivMaxLineLength)
        End If
        WorkDatas.Import(points)
    End Sub

    ''' <summary>
    ''' 他の処理から相対的に回転させられる
    ''' </summary>
    ''' <param name="rotationCenter">回転中心点</param>
    ''' <remarks>
    ''' 他の処理から相対的に回転された場合の処理
    ''' </remarks>
    Friend Overrides Sub RotationRelative(ByVal rotationCenter As SdoPoint, ByVal relativeAngleRadians As Double)
        ' The base call moves the vertices and center; the angles are then measured again from the
        ' first and last vertex so they match the new positions.
        MyBase.RotationRelative(rotationCenter, relativeAngleRadians)
        StartAngle = SdoTools.GetLineAngle(Me.Center, Vertexes.Item(0))
        EndAngle = SdoTools.GetLineAngle(Me.Center, Vertexes.Item(Vertexes.Count - 1))
    End Sub

    ''' <summary>
    ''' 他の処理から水平反転させられる
    ''' </summary>
    ''' <param name="pinX"></param>
    ''' <param name="ignoreSync">true指定の場合、関連する他の図形の反転処理を行わない</param>
    ''' <remarks>
    ''' 他の処理から水平反転された場合の処理
    ''' </remarks>
    Public Overrides Sub ReverseHorizon(ByVal pinX As Double, Optional ByVal ignoreSync As Boolean = False)
        ' As with rotation, the angles are measured from the mirrored vertices after the base
        ' call.
        MyBase.ReverseHorizon(pinX, ignoreSync)
        StartAngle = SdoTools.GetLineAngle(Me.Center, Vertexes.Item(0))
        EndAngle = SdoTools.GetLineAngle(Me.Center, Vertexes.Item(Vertexes.Count - 1))
    End Sub

    ''' <summary>
    ''' 他の処理から垂直反転させられる
    ''' </summary>
    ''' <param name="pinY"></param>
    ''' <param name="ignoreSync">true指定の場合、関連する他の図形の反転処理を行わない</param>
    ''' <remarks>
    ''' 他の処理から垂直反転された場合の処理
    ''' </remarks>
    Public Overrides Sub ReverseVertical(ByVal pinY As Double, Optional ByVal ignoreSync As Boolean = False)
        MyBase.ReverseVertical(pinY, ignoreSync)
        StartAngle = SdoTools.GetLineAngle(Me.Center, Vertexes.Item(0))
        EndAngle = SdoTools.GetLineAngle(Me.Center, Vertexes.Item(Vertexes.Count - 1))
    End Sub

#End Region

#Region " XML入出力 "

    Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement, ByVal args As SdoReadXmlIOArgs)

        MyBase.LoadXml(parent, args)

        ' When an attribute is absent, the angle is measured from Center and the vertex as they
        ' stand after the base LoadXml.
        If XmlTools.ContainsAttribute(parent, "StartAngle") Then
            StartAngle = XmlTools.GetAttributeValueDouble(parent, "StartAngle")
        Else
            StartAngle = SdoTools.GetLineAngle(Center, Vertexes.Item(0))
        End If
        If XmlTools.ContainsAttribute(parent, "EndAngle") Then
            EndAngle = XmlTools.GetAttributeValueDouble(parent, "EndAngle")
        Else
            EndAngle = SdoTools.GetLineAngle(Center, Vertexes.Item(1))
        End If

    End Sub

    Public Overrides Sub WriteXmlAttribute(ByVal writer As System.Xml.XmlWriter, ByVal args As SdoWriteXmlIOArgs)

        MyBase.WriteXmlAttribute(writer, args)

        ' These attribute names must match the ones LoadXml checks.
        XmlTools.WriteAttribute(writer, "StartAngle", StartAngle)
        XmlTools.WriteAttribute(writer, "EndAngle", EndAngle)

    End Sub

#End Region

#Region " その他の処理 "

    ''' <summary>
    ''' 円弧の構成する2点を、開始角、終了角から再計算する
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RefreshVertex()
        ' This is the inverse of the angle measurement: each end is placed Radius to the right of
        ' Center, then rotated about Center by its angle.
        Dim p1 = New SdoPoint(Center) : p1.Offset(Radius, 0) : p1.Rotation(Center, StartAngle)
        Vertexes.Item(0) = p1
        Dim p2 = New SdoPoint(Center) : p2.Offset(Radius, 0) : p2.Rotation(Center, EndAngle)
        Vertexes.Item(1) = p2
    End Sub

#End Region

End Class
